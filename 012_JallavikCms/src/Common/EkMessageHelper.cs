namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Web;
    using System.Xml;

    /// <summary>
    /// Gives the user-interface text under a key, in the user's language. The texts are the site's
    /// resource files App_GlobalResources/EkResource.resx (the default language) and
    /// EkResource.&lt;culture&gt;.resx (one per language), under the request's PhysicalAppPath (or
    /// the web application's folder). A key that no file holds gives the key itself.
    /// </summary>
    public class EkMessageHelper
    {
        private const string ResourceFolder = "App_GlobalResources";
        private const string ResourceName = "EkResource";

        private static readonly ConcurrentDictionary<string, Dictionary<string, string>> Files =
            new ConcurrentDictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

        private readonly EkRequestInformation requestInformation;

        public EkMessageHelper(EkRequestInformation requestInformation)
        {
            this.requestInformation = requestInformation;
        }

        /// <summary>The text under <paramref name="key"/> in the user's language (UserCulture).</summary>
        public string GetMessage(string key)
        {
            return this.GetMessageForLanguage(key, this.requestInformation == null ? 1033 : this.requestInformation.UserCulture);
        }

        /// <summary>
        /// The text under <paramref name="key"/> in the language <paramref name="languageId"/> (a
        /// culture id), else in the default language, else the key.
        /// </summary>
        public string GetMessageForLanguage(string key, int languageId)
        {
            if (string.IsNullOrEmpty(key))
            {
                return key;
            }
            string folder = this.ResourceDirectory();
            if (folder == null)
            {
                return key;
            }

            string text;
            string cultureName = CultureName(languageId);
            if (cultureName != null
                && Load(Path.Combine(folder, ResourceName + "." + cultureName + ".resx")).TryGetValue(key, out text))
            {
                return text;
            }
            if (Load(Path.Combine(folder, ResourceName + ".resx")).TryGetValue(key, out text))
            {
                return text;
            }
            return key;
        }

        private string ResourceDirectory()
        {
            string root = this.requestInformation == null ? null : this.requestInformation.PhysicalAppPath;
            if (string.IsNullOrEmpty(root))
            {
                root = HttpRuntime.AppDomainAppPath;
            }
            return string.IsNullOrEmpty(root) ? null : Path.Combine(root, ResourceFolder);
        }

        private static string CultureName(int languageId)
        {
            try
            {
                return languageId > 0 ? new CultureInfo(languageId).Name : null;
            }
            catch (ArgumentException)
            {
                return null;
            }
        }

        /// <summary>The name/value pairs of a .resx file; empty when the file is missing.</summary>
        private static Dictionary<string, string> Load(string path)
        {
            return Files.GetOrAdd(path, p =>
            {
                Dictionary<string, string> texts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                if (File.Exists(p))
                {
                    XmlDocument document = new XmlDocument();
                    document.Load(p);
                    foreach (XmlElement data in document.SelectNodes("/root/data"))
                    {
                        XmlNode value = data.SelectSingleNode("value");
                        texts[data.GetAttribute("name")] = value == null ? string.Empty : value.InnerText;
                    }
                }
                return texts;
            });
        }
    }
}
