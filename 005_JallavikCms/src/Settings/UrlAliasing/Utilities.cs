/*
 * Helpers for URL aliasing: they check alias rule settings against the configured sites, enabled
 * languages and file extensions, and they check a user's admin, author or view rights. They split
 * a request URL into its site-relative alias, host and extension, rebuild a target's query string
 * from an alias query by an action type, and test alias names for reserved words and forbidden
 * characters. The connection string and site path are read from configuration once, in the static
 * constructor. Methods that take an optional EkRequestInformation fall back to the current request
 * from ObjectFactory when given null. Two statically cached objects are reused across calls:
 * _ContentRW and _EkSite, the latter used only under padlock.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.DataIO.LicenseManager;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    using System.Configuration;
    using System.Data;
    using System.Data.SqlClient;
    using System.Web;

    using Newtonsoft.Json;


    internal class Utilities
    {
        /// <summary>
        /// Token placed between characters when InvalidCharacters is asked for its separated form.
        /// </summary>
        public static string[] stringSeparator = { "<~:~>" };
        /// <summary>
        /// Guards _EkSite in IsAdmin, whose request information is reassigned on each call.
        /// </summary>
        private static readonly object padlock = new object();
        private static Dictionary<string, string> _SiteCache;
        /// <summary>
        /// Created on the first HasAdminPermissions call with that call's request information, then
        /// reused by later calls and by HasAuthorPermissions.
        /// </summary>
        private static EkContentRW _ContentRW;
        /// <summary>
        /// Shared across requests; IsAdmin reads and re-targets it only while holding padlock.
        /// </summary>
        private static Jallavik.Cms.Site.EkSite _EkSite;
        private static readonly string _connectionString = string.Empty;
        private static readonly string _sitePath = string.Empty;
        public const string SiteRootLitral = "[Site Root]";

        /// <summary>
        /// Runs once, before the first use of any member, so configuration changes after that are
        /// not seen by GetConnectionString or GetSitePath.
        /// </summary>
        static Utilities()
        {
            // Throws at type initialisation if the "Jallavik.DbConnection" connection string is
            // missing, making every member of this class unusable.
            _connectionString = ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"].ConnectionString;
            // A missing or empty ek_sitePath leaves _sitePath as the empty string.
            if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_sitePath"]))
            {
                _sitePath = ConfigurationManager.AppSettings["ek_sitePath"];
            }
        }

        public static int GetContentLanguage(EkRequestInformation requestInfo)
        {
            int contentLanguage = requestInfo.ContentLanguage;

            // A language of -1 means none was chosen, so the default is used; for example -1 with
            // a default of 1033 gives 1033.
            if (requestInfo.ContentLanguage == -1)
            {
                contentLanguage = requestInfo.DefaultContentLanguage;
            }
            return contentLanguage;
        }

        public static List<String> GetFileExtList(String pageExtensions)
        {
            char[] separator = new[] { ',' };

            List<String> list = new List<String>();
            try
            {
                // A null pageExtensions makes Split throw a NullReferenceException, which the
                // catch passes on unchanged; entries are not trimmed.
                list = new List<string>(pageExtensions.Split(separator));
            }
            catch
            {
                throw;
            }
            return list;
        }

        public static String GetFileExtSqlFormat(String pageExtensions)
        {
            String theString = string.Empty;
            List<String> extensionList = GetFileExtList(pageExtensions);

            if (extensionList == null || extensionList.Count == 0)
            {
                return (string.Empty);
            }

            foreach (String extension_loopVariable in extensionList)
            {
                // Each entry is wrapped in single quotes, with embedded quotes doubled, for use
                // inside a SQL IN list; "aspx, htm" becomes 'aspx',' htm' after the trailing comma
                // is trimmed.
                theString = theString + "\'" + extension_loopVariable.Replace("'", "''") + "\',";
            }

            theString = theString.TrimEnd(',');
            return theString;
        }

        public static bool IsvalidFileExtension(AliasRuleData config, EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            
            List<FileExtension> lstPageExtension = ObjectFactory.GetAliasSettingsManager(ekRequestInfo).GetAllExtensions();
            bool isvalid = false;
            // The rule is valid when any extension known to the alias settings manager has the
            // rule's FileExtensionId.
            List<FileExtension> lstFileExtensions = lstPageExtension.Where(x => x.Id == config.FileExtensionId).ToList();

            if (lstFileExtensions != null && lstFileExtensions.Any())
            {
                isvalid = true;
            }

            return isvalid;
        }

        public static bool IsValidSiteId(AliasRuleData config, EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            bool isvalid = false;

            // Site id 0 is accepted without a lookup; a positive id must be a key in the site
            // list, and a negative id is rejected.
            if (config.SiteId == 0)
            {
                isvalid = true;
                return isvalid;
            }

            if (config.SiteId > 0)
            {
                Dictionary<long, string> lstSite = ObjectFactory.GetSite(ekRequestInfo).GetSiteList();

                if (lstSite != null && lstSite.Any())
                {
                    List<KeyValuePair<long, string>> lstsiteobj = lstSite.Where(x => x.Key == config.SiteId).ToList();
                    if (lstsiteobj != null && lstsiteobj.Any())
                    {
                        isvalid = true;
                    }
                }
            }

            return isvalid;
        }

        //Valid Language
        public static bool IsValidLanguageID(Int32 langId, EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            bool isvalid = false;
            // -1 is accepted as "any language"; a positive id must match an enabled locale, and 0
            // or other negatives give false.
            if (langId == -1)
                return true;

            if (langId > 0)
            {
                List<Jallavik.Cms.Localization.LocaleData> localelst = ObjectFactory.GetLocaleManager(ekRequestInfo).GetEnabledLocales();

                if (localelst != null && localelst.Any())
                {
                    List<Jallavik.Cms.Localization.LocaleData> localelstobj = localelst.Where(x => x.Id == langId).ToList();
                    if (localelstobj != null && localelstobj.Any())
                    {
                        isvalid = true;
                    }
                }
            }

            return isvalid;
        }


        public static string PrepareUrl(Uri url, string sitePath)
        {
            if (sitePath == null)
            {
                sitePath = string.Empty;
            }
            if (sitePath == "/")
            {
                // With a root site path, only the leading slashes are removed, e.g. "/News/A.aspx"
                // gives "news/a.aspx".
                return url.LocalPath.ToLower().TrimStart('/');
            }
            // The whole path is lowercased and every occurrence of the site path is removed;
            // "/CMS/About.aspx" with "/cms/" gives "about.aspx".
            return url.LocalPath.ToLower().Replace(sitePath.ToLower(), String.Empty);
        }

        public static bool isAliasingEnabled(EkRequestInformation ekRequestInfo = null)
        {

            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            AliasSettings domainSpecificConfig = ObjectFactory.GetAliasSettingsManager(ekRequestInfo).Get();
            bool isUrlaliasingLic = LicenseManager.IsFeatureEnable(ekRequestInfo, Feature.UrlAliasing);
            if (!isUrlaliasingLic)
            {
                // An unlicensed feature throws instead of returning false, so a normal return
                // means the license check passed and the result equals the domain setting.
                throw new LicenseViolationException("The provided license key does not support the URL aliasing feature");
            }
            bool isUrlaliasingEnable = domainSpecificConfig.IsAliasingEnabled;

            bool ret = (isUrlaliasingLic & isUrlaliasingEnable);
            return ret;
        }

        public static bool IsMultiSiteLicensed(EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            return LicenseManager.IsFeatureEnable(ekRequestInfo, Feature.MultiDomain);
        }

        public static string AppendQueryString(string target, string queryString, string queryStringValue)
        {
            string appendQueryString = string.Empty;

            char[] splitOptions = new[] { ',' };

            // Only the first comma-separated value is used, and it is appended without URL
            // encoding.
            string[] queryStringValues = queryStringValue.Split(splitOptions);

            appendQueryString = queryString + "=" + queryStringValues[0];

            int index = target.IndexOf('?');

            // "a.aspx" with "id" and "5,6" gives "a.aspx?id=5"; "a.aspx?x=1" gives
            // "a.aspx?x=1&id=5".
            if (index == -1)
            {
                appendQueryString = "?" + appendQueryString;
            }
            else if (index >= 0)
            {
                appendQueryString = "&" + appendQueryString;
            }
            return target + appendQueryString;
        }

        public static bool HasAdminPermissions(EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            if (_ContentRW == null)
            {
                _ContentRW = new EkContentRW(ekRequestInfo);
            }

            // Site administrators pass first; otherwise membership in the URL aliasing admin role
            // is checked through the cached _ContentRW.
            if (IsAdmin(ekRequestInfo))
            {
                return true;
            }

            else if (_ContentRW.IsARoleMember((long)EkEnumeration.CmsRoleIds.UrlAliasingAdmin, ekRequestInfo.UserId, false))
            {
                return true;
            }

            return false;
        }

        public static bool HasAuthorPermissions(EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            if (HasAdminPermissions(ekRequestInfo))
            {
                return true;
            }
            // _ContentRW is non-null here because the HasAdminPermissions call above creates it
            // when it is missing.
            return _ContentRW.IsARoleMember((long)EkEnumeration.CmsRoleIds.EditAlias, ekRequestInfo.UserId, false);
        }

        public static bool HasViewPermissions(EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            if (HasAdminPermissions(ekRequestInfo))
            {
                return true;
            }

            // Besides admins, any signed-in user who is not a membership user may view.
            if (ekRequestInfo != null && ekRequestInfo.UserId > 0 && !Convert.ToBoolean(ekRequestInfo.IsMembershipUser))
            {
                return true;
            }

            return false;
        }

        public static string GetAliasPart(Uri url, Boolean includeQuery = false, EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            // Uses the request's site path; GetAlias does the trimming.
            return GetAlias(url, ekRequestInfo.SitePath, includeQuery);
        }

        public static string GetAlias(Uri url, string sitePath, Boolean includeQuery)
        {
            string alias = string.Empty;

            char[] chars = { '/' };

            if (sitePath == null)
            {
                sitePath = string.Empty;
            }
            alias = url.LocalPath;
            // A root site path only loses its leading slashes; otherwise a case-insensitive prefix
            // match is cut off while the rest keeps its case.
            if (sitePath == "/")
            {
                alias = alias.TrimStart(chars);
            }
            else if (alias.ToLower().StartsWith(sitePath.ToLower()))
            {
                // For example "/cms/News/a.aspx" with site path "/cms/" gives "News/a.aspx"; an
                // empty site path matches every path and removes nothing.
                alias = alias.Substring(sitePath.Length, alias.Length - sitePath.Length);
            }

            if (includeQuery)
            {
                // Uri.Query includes the leading '?', so "news/a.aspx" becomes "news/a.aspx?id=1".
                alias = alias + url.Query;
            }

            return alias;
        }

        public static string GetFileExtension(Uri url)
        {
            string fileExt = "";

            if (url.GetLeftPart(UriPartial.Path).EndsWith("/"))
            {
                fileExt = "/";
            }
            else
            {
                fileExt = Path.GetExtension(url.GetLeftPart(UriPartial.Path));
            }
            return fileExt;
        }

        public static long GetSiteId(string host, EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            return ObjectFactory.GetSite(ekRequestInfo).GetSiteId(host);
        }

        public static string GetHost(Uri url, EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            return GetHost(url, ekRequestInfo.SitePath);
        }

        public static string GetHost(Uri url, string sitePath)
        {
            string host = string.Empty;
            char[] chars = { '/' };
            if (sitePath == null)
            {
                sitePath = string.Empty;
            }

             string urlPart = url.GetLeftPart(UriPartial.Authority).Replace(url.GetLeftPart(UriPartial.Scheme), String.Empty);

             if (sitePath == "/")
             {
                 host = urlPart;
             }
             else
             {
                 host = urlPart + sitePath.TrimEnd(chars);
             }

            return host;
        }

        public static string InvalidCharacters(bool tildaSeperated = false)
        {
            if (tildaSeperated)
            {
                // Each forbidden character becomes its own item, joined by stringSeparator[0].
                return string.Join(stringSeparator[0], "\\<> :|?''^%$!*#".ToCharArray());
            }
            return "\\<> :|?''^%$!*#";
        }

        public static List<T> EnumToList<T>()
        {
            Type enumType = typeof(T);
            // Can't use type constraints on value types, so have to do check like this
            if (enumType.BaseType != typeof(Enum))
            {
                throw new ArgumentException("T must be of type System.Enum");
            }

            var enumValArray = Enum.GetValues(enumType);
            List<T> enumValList = new List<T>(enumValArray.Length);

            // Each value is unboxed as int, so T must be an enum whose underlying type is int.
            foreach (int val in enumValArray)
            {
                enumValList.Add((T)Enum.Parse(enumType, val.ToString()));
            }
            return enumValList;
        }

        /// <summary>
        /// Each access builds a new placeholder, so changes a caller makes are not seen by other
        /// callers.
        /// </summary>
        public static UrlAliasAutoData NullUrlAliasAutoData
        {
            get
            {
                return new UrlAliasAutoData(0, EkEnumeration.AutoAliasType.Taxonomy, 0, string.Empty);
            }
        }

        public static List<UrlAliasAutoData> NullListUrlAliasAutoData
        {
            get
            {
                return new List<UrlAliasAutoData>();
            }
        }

        public static UrlAliasManualData NullUrlAliasManualData
        {
            get
            {
                return new UrlAliasManualData(0, 0, string.Empty, string.Empty);
            }
        }


        public static UrlAliasRegExData NullUrlAliasRegExData
        {
            get
            {
                return new UrlAliasRegExData(string.Empty, 0, string.Empty, string.Empty);
            }
        }
        public struct QuickLink
        {
            public string Path;
            public string Query;
            public string FullLink;

            public QuickLink(string partialUrl)
            {
                FullLink = partialUrl;
                Path = partialUrl;
                Query = string.Empty;
                // "a/b.aspx?x=1" gives Path "a/b.aspx" and Query "?x=1", keeping the '?'; without
                // a '?', Query is empty and Path is the whole input.
                int index = partialUrl.IndexOf('?');
                if (index > -1)
                {
                    Path = partialUrl.Substring(0, index);
                    Query = partialUrl.Substring(index);
                }
            }
        }

        public static bool HasDosReservedWord(string path)
        {
            bool ret = false;
            char[] delimiter = { '/' };
            // Each '/' segment is checked on its own with an exact match, so "docs/AUX/page" is
            // flagged because of "AUX".
            string[] parts = path.Split(delimiter);
            foreach (string part_loopVariable in parts)
            {
                var part = part_loopVariable;
                if ((IsDosReservedWord(part)))
                {
                    ret = true;
                    break;
                }
            }
            return ret;
        }

        public static bool HasDosReservedWords(string aliasName)
        {
            bool ret = false;
            string words = "NUL.,AUX.,CON.,COM1-4.,LPT1-3.,PRN.";
            char[] splitChar = { ',' };
            string strlower = aliasName.ToLower();
            // A non-empty ek_InvalidAliasWords setting replaces the default list.
            if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_InvalidAliasWords"]))
            {
                words = ConfigurationManager.AppSettings["ek_InvalidAliasWords"];
            }

            words = words.ToLower();

            string[] keywords = words.Split(splitChar);
            foreach (string s in keywords)
            {
                // Unlike HasDosReservedWord, this is a substring test that keeps the trailing dot,
                // so "files/aux.aspx" matches "aux." while "files/aux" does not.
                if (strlower.Contains(s))
                {
                    ret = true;
                    break;
                }
            }
            return ret;
        }

        public static string GetAssetUrl(string targetLink, EkRequestInformation requestInfo)
        {
            string ret = string.Empty;
            try
            {
                // An image link is returned unchanged.
                if (EkFunctions.IsImage(Path.GetExtension(targetLink)))
                {
                    ret = targetLink;
                }

                string fileName = Path.GetFileName(targetLink);
                // A link to downloadasset.aspx gets the application path prefixed and takes
                // precedence over the image case; any other link gives the empty string.
                if (fileName.ToLower() == "downloadasset.aspx")
                {
                    ret = requestInfo.ApplicationPath + targetLink;
                }
                return ret;
            }
            catch (Exception ex)
            {
                // Exceptions thrown by the path calls are logged and whatever ret held so far is
                // returned.
                EkException.LogException(ex);
            }
            return ret;
        }

        public static void WriteToLog(string message)
        {
        }

        #region Private Members

        private static bool IsAdmin(EkRequestInformation requestInfo)
        {
            Hashtable permissionData;
            lock (padlock)
            {
                if (_EkSite == null)
                {
                    _EkSite = new Jallavik.Cms.Site.EkSite(requestInfo);
                }
                else
                {
                    // The shared EkSite is re-pointed at each request before checking; callers
                    // take padlock so only one uses this instance at a time.
                    _EkSite.RequestInformation = requestInfo;
                }
                // Only the "IsAdmin" entry is requested, and it is read after the lock is released
                // from the local hashtable.
                permissionData = _EkSite.GetPermissions(0, 0, "IsAdmin");
            }
            // A missing entry yields null, and Convert.ToBoolean(null) is false, so the user is
            // then treated as non-admin.
            if (Convert.ToBoolean(permissionData["IsAdmin"]))
            {
                return true;
            }
            return false;
        }

        public static bool IsPhysicalTemplate(Uri url, EkRequestInformation ekRequestInfo = null)
        {
            ekRequestInfo = ekRequestInfo ?? ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            // The page name is the site-relative path without its query.
            string pageName = GetAliasPart(url, false, null);

            string query = string.Empty;
            bool isMatch = false;

            // The output parameter @result is set to 1 when a template has that exact file name in
            // the given language, otherwise 0.
            query = "if(exists(Select template_filename from dbo.templates_tbl where template_filename = @PageName and content_language = @ContentLanguage)) set @result=1 else set @result=0";

            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = ekRequestInfo.ConnectionString;
                using (SqlCommand cmd = new SqlCommand(query, connection))
                {
                    cmd.Parameters.Add("@PageName", SqlDbType.NVarChar, 255).Value = pageName;
                    // The site's default content language is used, not the request's current
                    // language.
                    cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int, 4).Value = ekRequestInfo.DefaultContentLanguage;
                    cmd.Parameters.Add("@result", SqlDbType.Int).Direction = ParameterDirection.Output;
                    connection.Open();
                    cmd.ExecuteNonQuery();
                    isMatch = Convert.ToBoolean(cmd.Parameters["@result"].Value);
                }
                connection.Close();
            }

            return isMatch;
        }

        public static string GetDefaultPage(string path)
        {
            string defaultPage = string.Empty;
            char[] separator = { ',' };
            if (ConfigurationManager.AppSettings["ek_DefaultPage"] != null)
            {
                string[] defaultPages = ConfigurationManager.AppSettings["ek_DefaultPage"].Split(separator);

                // A trailing backslash is added so each candidate name joins as a file in that
                // folder.
                if (!path.EndsWith("\\"))
                {
                    path = path + "\\";
                }
                // Candidates are tried in the order listed in ek_DefaultPage and the first
                // existing file wins; if the setting is missing or none exists, the empty string
                // is returned.
                foreach (string dp_loopVariable in defaultPages)
                {
                    var dp = dp_loopVariable;
                    if (File.Exists(path + dp))
                    {
                        defaultPage = dp;
                        break;
                    }
                }
            }
            return defaultPage;
        }

        public static string ProcessQueryString(string aliasQuery, string target, EkEnumeration.QueryStringActionType action)
        {
            char[] chars = { '?' };
            string targetQuery = target;
            string config = string.Empty;
            string cmsQuery = string.Empty;
            if (target.Contains("?"))
            {
                // For target "page.aspx?id=5", cmsQuery becomes "id=5" and targetQuery
                // "page.aspx"; the alias query "?a=1" becomes config "a=1".
                cmsQuery = target.Substring(target.IndexOf('?') + 1);
                targetQuery = target.Substring(0, target.IndexOf('?'));
            }
            config = aliasQuery.TrimStart(chars);
            // Remove drops the alias query and keeps the target's own query: "page.aspx?id=5".
            if ((action == EkEnumeration.QueryStringActionType.RemoveQueryString) && (!string.IsNullOrEmpty(cmsQuery)))
            {
                targetQuery = targetQuery + "?" + cmsQuery;
            }

            if (action == EkEnumeration.QueryStringActionType.AppendQueryString)
            {
                if (!string.IsNullOrEmpty(config))
                {
                    if (!string.IsNullOrEmpty(cmsQuery))
                    {
                        config = "&" + config;
                        cmsQuery = "?" + cmsQuery;
                    }
                    else
                    {
                        config = "?" + config;
                    }
                    // Append puts the alias query after the target's query: "page.aspx?id=5&a=1";
                    // with no target query it gives "page.aspx?a=1".
                    targetQuery = targetQuery + cmsQuery + config;
                }
                else
                {
                    // With an empty alias query only the target query is kept; if that is also
                    // empty, the result ends in a bare '?'.
                    targetQuery = targetQuery + "?" + cmsQuery;
                }
            }

            if (action == EkEnumeration.QueryStringActionType.ReplaceQueryString)
            {
                // Replace discards the target's query: "page.aspx?a=1".
                targetQuery = targetQuery + "?" + config;
            }
            if (action == EkEnumeration.QueryStringActionType.MergeQueryString)
            {
                NameValueCollection cms = HttpUtility.ParseQueryString(cmsQuery);
                // For Merge, alias query keys win and target query keys are added only when
                // absent; "?id=9&a=1" against "id=5" gives "page.aspx?id=9&a=1", URL-encoded by
                // the collection's ToString.
                NameValueCollection user = HttpUtility.ParseQueryString(config);

                foreach (var a_loopVariable in cms.AllKeys)
                {
                    var a = a_loopVariable;
                    string[] userKeys = user.AllKeys;
                    // The keys are re-sorted on every pass because user grows inside the loop and
                    // BinarySearch needs sorted input.
                    Array.Sort(userKeys);
                    if (Array.BinarySearch(userKeys, a) < 0)
                    {
                        user.Add(a, cms[a]);
                    }
                }
                targetQuery = targetQuery + "?" + user.ToString();
            }
            return targetQuery;
        }


        public static EkEnumeration.QueryStringActionType GetQueryStringType(int QueryStringType)
        {
            // Stored codes 1, 2 and 3 map to Replace, Append and Merge; any other number, 0
            // included, means Remove.
            switch (QueryStringType)
            {
                case 1:
                    return EkEnumeration.QueryStringActionType.ReplaceQueryString;
                case 2:
                    return EkEnumeration.QueryStringActionType.AppendQueryString;
                case 3:
                    return EkEnumeration.QueryStringActionType.MergeQueryString;
                default:
                    return EkEnumeration.QueryStringActionType.RemoveQueryString;
            }
        }

        public static int GetQueryStringType(EkEnumeration.QueryStringActionType QueryStringType)
        {
            // Inverse of the overload above: Remove and any unlisted value give 0, so a code
            // outside 1 to 3 comes back as 0.
            switch (QueryStringType)
            {
                case EkEnumeration.QueryStringActionType.ReplaceQueryString:
                    return 1;
                case EkEnumeration.QueryStringActionType.AppendQueryString:
                    return 2;
                case EkEnumeration.QueryStringActionType.MergeQueryString:
                    return 3;
                default:
                    return 0;
            }
        }

        public static string GetConnectionString
        {
            get
            {
                return _connectionString;
            }
        }

        /// <summary>
        /// Empty unless ek_sitePath was set when the class was first used.
        /// </summary>
        public static string GetSitePath
        {
            get
            {
                return _sitePath;
            }
        }

        public static bool IsValidExtension(string extensionString)
        {
            bool isValid = true;
            char[] splitter = { ',' };
            char[] trim = { '.' };
            // The '.' and the space are forbidden too, so ".aspx,.htm" passes while ".tar.gz" and
            // ".aspx, .htm" fail.
            char[] invalidChars = "\\<> :|?'.".ToCharArray();
            string[] extensions = extensionString.Split(splitter);

            foreach (string extension in extensions)
            {
                // Only leading dots are trimmed before the test; an empty entry from ",," passes.
                if (extension.TrimStart(trim).IndexOfAny(invalidChars) > -1)
                {
                    isValid = false;
                    break;
                }
            }
            return isValid;
        }

        public static bool IsInValidReplacementChar(string charSeperator)
        {
            bool isValid = true;
            // Returns false only when the whole string equals one of these single characters; "-"
            // and multi-character strings give true, "/" gives false.
            char[] invalidChars = "[,\\<> :|?']#*&%/.".ToCharArray();

            foreach (char invalidChar in invalidChars)
            {
                if (charSeperator.Equals(invalidChar.ToString()))
                {
                    isValid = false;
                    break;
                }
            }
            return isValid;
        }

        public static bool IsDosReservedWord(string wordtocheck)
        {
            bool ret = false;
            string words = "NUL.,AUX.,CON.,COM1-4.,LPT1-3.,PRN.";
            char[] splitChar = { ',' };
            string strlower = wordtocheck.ToLower();
            char[] split = { '.' };
            if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_InvalidAliasWords"]))
            {
                words = ConfigurationManager.AppSettings["ek_InvalidAliasWords"];
            }

            words = words.ToLower();

            string[] keywords = words.Split(splitChar);

            foreach (string s in keywords)
            {
                // Compared case-insensitively against each list entry without its trailing dot, so
                // "CON" matches "con." but "con.aspx" does not.
                if (strlower == s.TrimEnd(split))
                {
                    ret = true;
                    break;
                }
            }
            return ret;
        }

        public static bool HasInvalidCharacters(string word)
        {
            bool ret = false;
            // Uses the unseparated list, so "my page" is flagged because of the space.
            char[] chars = InvalidCharacters(false).ToCharArray();
            foreach (char c in chars)
            {
                if (word.IndexOf(c) >= 0)
                {
                    ret = true;
                    break;
                }
            }
            return ret;
        }
        #endregion
    }

    internal class UrlAliasingConstants
    {
        /// <summary>
        /// The setting is parsed again on every access, so each read reflects the current
        /// SqlCommandTimeoutSeconds value.
        /// </summary>
        public static int SqlCommandTimeout
        {
            get
            {
                int value = 30;
                int.TryParse(ConfigurationManager.AppSettings["SqlCommandTimeoutSeconds"], out value);
                return value;
            }
        }
    }
}
