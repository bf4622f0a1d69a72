namespace Jallavik.Cms.CampaignManagement
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Xml.Serialization;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.DxH;
    using Jallavik.Cms.Core;

    /// <summary>
    /// Helpers that campaign management's managers share: title and alias rules, XML
    /// serialization, the DxH hub's connection, site paths and the landing page resolvers.
    /// </summary>
    internal static class Utility
    {
        /// <summary>
        /// Characters a title may not hold, since a title also names a folder.
        /// </summary>
        public static readonly char[] BadCharsArray = "\\/:*?\"<>|".ToCharArray();

        /// <summary>
        /// True when the text holds something other than white space.
        /// </summary>
        public static bool ValidateTextValue(this string value)
        {
            return !string.IsNullOrWhiteSpace(value);
        }

        /// <summary>
        /// True when the title holds none of BadCharsArray.
        /// </summary>
        public static bool IsValidTitle(this string title)
        {
            return title != null && title.IndexOfAny(BadCharsArray) < 0;
        }

        /// <summary>
        /// The title with each of BadCharsArray made an underscore, so that it can name a folder.
        /// </summary>
        public static string FormatTitle(string title)
        {
            foreach (char badChar in BadCharsArray)
            {
                title = title.Replace(badChar, '_');
            }
            return title;
        }

        /// <summary>
        /// The text as a URL alias path: trimmed, white space made hyphens, and the characters
        /// that a path may not hold (BadCharsArray but the slash, and # % &amp; + ') dropped.
        /// </summary>
        public static string FormatAlias(this string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return string.Empty;
            }
            string alias = Regex.Replace(value.Trim(), @"\s+", "-");
            return Regex.Replace(alias, "[\\\\:*?\"<>|#%&+']", string.Empty);
        }

        /// <summary>
        /// The object written as XML by XmlSerializer; the types that its type names as
        /// ServiceKnownType (e.g. the action types of a call to action) may stand in its members.
        /// </summary>
        public static string XmlSerialize<T>(T value)
        {
            XmlSerializer serializer = new XmlSerializer(value.GetType(), KnownTypes(value.GetType()));
            using (StringWriter writer = new StringWriter())
            {
                serializer.Serialize(writer, value);
                return writer.ToString();
            }
        }

        /// <summary>
        /// The object that XmlSerialize wrote.
        /// </summary>
        public static T XmlDeserialize<T>(string xml)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(T), KnownTypes(typeof(T)));
            using (StringReader reader = new StringReader(xml))
            {
                return (T)serializer.Deserialize(reader);
            }
        }

        private static Type[] KnownTypes(Type type)
        {
            return type.GetCustomAttributes(typeof(System.ServiceModel.ServiceKnownTypeAttribute), true)
                .Cast<System.ServiceModel.ServiceKnownTypeAttribute>()
                .Where(a => a.Type != null && !a.Type.IsAbstract)
                .Select(a => a.Type)
                .ToArray();
        }

        /// <summary>
        /// The object written as XML, as the DxH mapping records store object definitions.
        /// </summary>
        public static string SerializeObject<T>(T value)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(T));
            using (StringWriter writer = new StringWriter())
            {
                serializer.Serialize(writer, value);
                return writer.ToString();
            }
        }

        /// <summary>
        /// The object that SerializeObject wrote; the default of T for empty text.
        /// </summary>
        public static T DeserializeObject<T>(string xml)
        {
            if (string.IsNullOrEmpty(xml))
            {
                return default(T);
            }
            XmlSerializer serializer = new XmlSerializer(typeof(T));
            using (StringReader reader = new StringReader(xml))
            {
                return (T)serializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// The connection to the DxH hub: the connection of adapter Constants.DxhConnectionAdapterName
        /// named Constants.DxHConnectionName. When none is stored, an empty connection (no end point),
        /// so that the hub's clients stay unconnected.
        /// </summary>
        public static DxHConnectionData GetDxhConnectionData()
        {
            DxHConnectionCriteria criteria = new DxHConnectionCriteria();
            criteria.AddFilter(DxHConnectionProperty.AdapterName, CriteriaFilterOperator.EqualTo, Constants.DxhConnectionAdapterName);
            criteria.AddFilter(DxHConnectionProperty.ConnectionName, CriteriaFilterOperator.EqualTo, Constants.DxHConnectionName);
            List<DxHConnectionData> connections = ObjectFactory.GetDxHConnection().GetList(criteria);
            return (connections != null ? connections.FirstOrDefault() : null) ?? new DxHConnectionData();
        }

        /// <summary>
        /// The name of the connection through which the hub calls back into the CMS (the site
        /// setting DxHInboundConnection); empty when it is not set.
        /// </summary>
        public static string GetDxhInboundConnection()
        {
            SiteSettingData setting = ObjectFactory.GetSiteSetting().GetItem((long)EkEnumeration.SiteSetting.DxHInboundConnection, 0);
            return (setting != null && setting.Value != null) ? setting.Value : string.Empty;
        }

        /// <summary>
        /// The social channels of a landing page; without a page, or when the page has none, the
        /// channels of the campaign management settings (read from the site settings when none are
        /// given).
        /// </summary>
        public static List<SocialChannelData> GetSocialChannelsData(LandingPageData landingPageData, CampaignManagementSettingsData settings)
        {
            if (landingPageData != null && landingPageData.SocialChannels != null && landingPageData.SocialChannels.SocialChannelsList != null)
            {
                return landingPageData.SocialChannels.SocialChannelsList;
            }
            if (settings == null)
            {
                SiteSettingData setting = ObjectFactory.GetSiteSetting().GetItem((long)EkEnumeration.SiteSetting.CampaignManagementSettingsKey, 0);
                if (setting != null && !string.IsNullOrEmpty(setting.Value))
                {
                    settings = DeserializeObject<CampaignManagementSettingsData>(setting.Value);
                }
            }
            return (settings != null && settings.SocialChannels != null && settings.SocialChannels.SocialChannelsList != null)
                ? settings.SocialChannels.SocialChannelsList
                : new List<SocialChannelData>();
        }

        /// <summary>
        /// The physical path of a site path.
        /// </summary>
        public static string MapPath(string path)
        {
            return EkFunctions.TellaraMapPath(path);
        }

        /// <summary>
        /// A site-relative link made absolute on the host of the current request (or, without a
        /// request, the host the request information names). An absolute link stays as it is.
        /// </summary>
        public static string MakeAbsoluteOnCurrentDomain(string link, EkRequestInformation requestInformation, HttpRequest request)
        {
            Uri absolute;
            if (Uri.TryCreate(link, UriKind.Absolute, out absolute) && (absolute.Scheme == Uri.UriSchemeHttp || absolute.Scheme == Uri.UriSchemeHttps))
            {
                return link;
            }
            string authority = (request != null)
                ? request.Url.GetLeftPart(UriPartial.Authority)
                : EkFunctions.TellaraGetHttpType(requestInformation) + requestInformation.HostUrl;
            string path = link.StartsWith("/") ? link : requestInformation.SitePath + link;
            return authority.TrimEnd('/') + "/" + path.TrimStart('/');
        }

        /// <summary>
        /// The concrete classes of the loaded assemblies that implement or derive from T.
        /// </summary>
        public static List<Type> GetAllTypes<T>()
        {
            List<Type> types = new List<Type>();
            foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type[] assemblyTypes;
                try
                {
                    assemblyTypes = assembly.GetTypes();
                }
                catch (ReflectionTypeLoadException ex)
                {
                    assemblyTypes = ex.Types.Where(t => t != null).ToArray();
                }
                types.AddRange(assemblyTypes.Where(t => t.IsClass && !t.IsAbstract && typeof(T).IsAssignableFrom(t)));
            }
            return types;
        }
    }
}
