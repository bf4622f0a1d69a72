#region Using Directives

using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Web;

#endregion

namespace Jallavik.Cms.Messaging.MessageFormatting {

    /// <summary>
    /// Replaces the tokens of a message template with the mapped values
    /// </summary>
    public static class MessageTemplateProcessor {
        public static string Process(MessageTemplateData data, string messageTemplate) {

            // Keys are used as regex patterns unescaped, so the dots in names like
            // "system.siteurl" match any character.
            foreach (KeyValuePair<string, string> item in data.Map) {
                string token = MakeToken(item.Key);
                string value = item.Value;

                // In a regex replacement string, "$" marks a substitution. It is swapped for "|~|"
                // before the replace and restored afterwards, so a literal "$" in a value
                // survives. A "|~|" already in the template also becomes "$". A null value is
                // replaced by an empty string.
                value = RemoveSpecialChars(value);
                messageTemplate = Regex.Replace(messageTemplate, token, value, RegexOptions.IgnoreCase);
                messageTemplate = AddSpecialChars(messageTemplate);
            }
            return messageTemplate;
        }

        /// <summary>
        /// Wraps a token name in the token delimiters.
        /// </summary>
        /// <param name="name">Token name</param>
        /// <returns>Token string with the expected delimiters</returns>
        private static string MakeToken(string name) {
            return "@" + name + "@";
        }

        /// <summary>
        /// Returns the value of a token.
        /// </summary>
        /// <param name="data">Template data</param>
        /// <param name="name">Token name string</param>
        /// <returns>Fixed placeholder value.</returns>
        static string GetValue(MessageTemplateData data, string name) {
            string value = "cats";
            return value;
        }

        static List<string> GetTokens(string template) {
            List<string> values = new List<string>();

            // Captures the name between two "@" signs, e.g. "System.SiteUrl" from
            // "@System.SiteUrl@".
            string sRegEx = "@([\\.0-9a-zA-Z^@]+)@";
            var sInput = template;
            Regex regex = new Regex(sRegEx);
            foreach (Match match in regex.Matches(sInput)) {
                if (match.Success && match.Groups.Count > 0) {
                    values.Add(match.Groups[1].Value);
                }
            }
            return values;
        }

        private static string RemoveSpecialChars(string value) {
            string result = string.Empty;
            if (value != null) {
                result = value.Replace("$", "|~|");
            }
            else {
                result = "";
            }
            return result;
        }

        private static string AddSpecialChars(string value) {
            string result = string.Empty;
            return value.Replace("|~|", "$");
        }
    }
}
