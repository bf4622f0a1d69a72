/*
 * Parses, builds and prints language tags made of a language, script, region and private-use
 * subtag. A tag enters through the single-string constructor, which splits it with one regular
 * expression, or through the four-part constructor, which cleans each part and can pull a missing
 * script or region out of the language argument. ToString joins the stored subtags back into a
 * hyphenated tag. Before writing the script, it asks GetSuppressedScript, which reads an XML
 * registry at RegistryUri. If that lookup names the same script for the language, the script is
 * left out.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.XPath;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

namespace Jallavik.Cms.Localization
{
    [Serializable()]
    public class LanguageTag
    {
        public LanguageTag()
        {
        }
        /// <summary>
        /// A null or empty argument leaves every subtag null. Otherwise the pattern's optional
        /// groups that do not match give empty strings, so "en-US" yields language "en", script "",
        /// region "US" and private use "".
        /// </summary>
        public LanguageTag(String languageTag)
        {
            if (!String.IsNullOrEmpty(languageTag))
            {
                String pattern = "(?<language>[a-z]{2,3})(\\-(?<script>[A-Za-z]{4}))?(\\-(?<region>[A-Z]{2}|[0-9]{3}))?(\\-x\\-(?<privateuse>[A-Za-z0-9]{1,8}))?";
                Match match = Regex.Match(languageTag, pattern);
                if (match.Success)
                {
                    this.LanguageSubtag = match.Groups["language"].Value;
                    this.ScriptSubtag = match.Groups["script"].Value;
                    this.RegionSubtag = match.Groups["region"].Value;
                    this.PrivateUseSubtag = match.Groups["privateuse"].Value;
                }
                else
                {
                    throw new ArgumentException(String.Format("Unrecognized language tag format: '{0}'", languageTag), "LanguageTag");
                } 
            }
        }
        public LanguageTag(String languageSubtag, String scriptSubtag, String regionSubtag, String privateUseSubtag)
        {
            String language = languageSubtag;
            Int32 subtagIndex = -1;
            if (!String.IsNullOrEmpty(language))
            {
                // Index of the first hyphen, reused below to cut the script and region out of the
                // same argument, e.g. 2 for "sr-Latn".
                subtagIndex = language.IndexOf('-');
                // With no hyphen the whole argument is taken as the language subtag; with one,
                // only the part before it, lowercased.
                String actualLanguageSubtag = (subtagIndex >= 0 ? language.Substring(0, subtagIndex) : language);
                this.LanguageSubtag = actualLanguageSubtag.ToLower();
            }

            if (!String.IsNullOrEmpty(scriptSubtag))
            {
                this.ScriptSubtag = scriptSubtag;
            }
            else if (!String.IsNullOrEmpty(language) && Regex.IsMatch(language, "[a-z]{2,3}-[A-Za-z]{4}"))
            {
                // Falls back to the subtag after the first hyphen when the language argument carries
                // a four-letter script, e.g. "zh-Hant" gives script "Hant".
                this.ScriptSubtag = language.Substring(subtagIndex + 1).Split('-')[0];
            }

            if (!String.IsNullOrEmpty(regionSubtag))
            {
                this.RegionSubtag = regionSubtag.ToUpper();
            }
            else if (!String.IsNullOrEmpty(language) && Regex.IsMatch(language, "[a-z]{2,3}-[A-Z]{2}|[0-9]{3}"))
            {
                // Drops a leading four-letter script before taking the next hyphen-separated
                // piece, e.g. "zh-Hant-TW" gives "Hant-TW", then "TW".
                this.RegionSubtag = Regex.Replace(language.Substring(subtagIndex + 1), "^[A-Za-z]{4}-", String.Empty).Split('-')[0];
            }

            if (!String.IsNullOrEmpty(privateUseSubtag))
            {
                String actualPrivateUseSubtag = privateUseSubtag;
                // A leading "x-" in any case is stripped so "x-abc" and "abc" store the same
                // value; ToString adds "x-" back.
                if (actualPrivateUseSubtag.StartsWith("x-", StringComparison.InvariantCultureIgnoreCase))
                {
                    actualPrivateUseSubtag = actualPrivateUseSubtag.Substring(2);
                }
                this.PrivateUseSubtag = actualPrivateUseSubtag;
            }
        }

        /// <summary>
        /// These Enterprise Library validators only run when a validator is invoked on the object;
        /// the setters themselves accept any string.
        /// </summary>
        [RegexValidator("[a-z]{2,3}")]
        public String LanguageSubtag { get; set; }
        [RegexValidator("[A-Za-z]{4}")]
        public String ScriptSubtag { get; set; }
        [RegexValidator("[A-Z]{2}|[0-9]{3}")]
        public String RegionSubtag { get; set; }
        [RegexValidator("[A-Za-z0-9]{1,8}")]
        public String PrivateUseSubtag { get; set; }

        /// <summary>
        /// When null, no suppress-script lookup happens and a non-empty script is always written.
        /// Its AbsoluteUri is read, so a relative Uri cannot be used here.
        /// </summary>
        public Uri RegistryUri { get; set; }

        /// <summary>
        /// Generates a language tag based on the stored data.
        /// </summary>
        /// <returns>Specified Language Tag</returns>
        public override String ToString()
        {
            String languageTag = String.Empty;
            if (!String.IsNullOrEmpty(this.LanguageSubtag))
            {
                languageTag += this.LanguageSubtag;
            }
            // The script is written only when it differs from the registry's suppress-script for
            // the language. For example, if the registry gives "Latn" for "en", the subtags "en"
            // and "Latn" print as "en". With no language subtag the comparison is against an empty
            // string, so the script is always written.
            if (!String.IsNullOrEmpty(this.ScriptSubtag))
            {
                String suppressedScript = String.Empty;
                if (!String.IsNullOrEmpty(this.LanguageSubtag))
                {
                    suppressedScript = this.GetSuppressedScript(this.LanguageSubtag);
                }
                if (this.ScriptSubtag != suppressedScript)
                {
                    // "und" supplies a primary subtag when only script or region is set, e.g.
                    // region "US" alone prints "und-US".
                    if (languageTag.Length == 0)
                    {
                        languageTag += "und";
                    }
                    languageTag += String.Format("-{0}", this.ScriptSubtag);
                }
            }
            if (!String.IsNullOrEmpty(this.RegionSubtag))
            {
                if (languageTag.Length == 0)
                {
                    languageTag += "und";
                }
                languageTag += String.Format("-{0}", this.RegionSubtag);
            }
            if (!String.IsNullOrEmpty(this.PrivateUseSubtag))
            {
                // Private use stands alone without "und", so a tag with only private use "abc"
                // prints "x-abc".
                if (languageTag.Length > 0)
                {
                    languageTag += "-";
                }
                languageTag += String.Format("x-{0}", this.PrivateUseSubtag);
            }
            return languageTag;
        }


        /// <summary>
        /// Loads the whole registry document on every call, then returns the first matching
        /// language's suppress-script text. It returns an empty string when RegistryUri is null or
        /// no entry matches. Load errors are not caught here.
        /// </summary>
        private String GetSuppressedScript(String languageSubtag)
        {
            String suppressScriptValue = String.Empty;
            if (this.RegistryUri != null)
            {
                XmlReaderSettings settings = new XmlReaderSettings();
                // DTDs are ignored and no resolver is set, so no external entities or documents
                // are fetched while reading.
                settings.DtdProcessing = DtdProcessing.Ignore;
                settings.XmlResolver = null;
                XPathDocument doc;
                // The reader can be closed right away because XPathDocument reads the whole input
                // into memory.
                using (XmlReader reader = XmlReader.Create(this.RegistryUri.AbsoluteUri, settings))
                {
                    doc = new XPathDocument(reader);
                }
                XPathNavigator navigator = doc.CreateNavigator();
                if (navigator != null)
                {
                    String xpath = String.Format("/registry/language[subtag={0}]/suppress-script", ToXPathLiteral(languageSubtag));
                    XPathNavigator suppressScriptNode = navigator.SelectSingleNode(xpath);
                    if (suppressScriptNode != null)
                    {
                        suppressScriptValue = suppressScriptNode.Value;
                    }
                }
            }
            return suppressScriptValue;
        }

        /// <summary>
        /// XPath 1.0 literals have no escape character, so the quote mark not present in the value
        /// is used to wrap it. If both appear, the value is split at each apostrophe and rebuilt
        /// with concat. For example, a'b"c becomes concat('a', "'", 'b"c').
        /// </summary>
        private static String ToXPathLiteral(String value)
        {
            if (!value.Contains("'"))
            {
                return "'" + value + "'";
            }
            if (!value.Contains("\""))
            {
                return "\"" + value + "\"";
            }
            return "concat('" + value.Replace("'", "', \"'\", '") + "')";
        }
    }
}
