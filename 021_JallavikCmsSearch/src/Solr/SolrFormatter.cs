namespace Jallavik.Cms.Search.Solr
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// Writes values in Solr's query syntax, builds the filter queries of refinements and facets
    /// (title:"x", price:[10 TO 20]), and takes the language prefix off language-sensitive values
    /// ("1033|car" is stored for "car" in language 1033).
    /// </summary>
    public static class SolrFormatter
    {
        /// <summary>
        /// The characters the Solr query parser treats as syntax; the wildcards * and ? are left as
        /// they are.
        /// </summary>
        private const string SpecialCharacters = "+-&|!(){}[]^\"~:\\/";

        private static readonly Regex LanguagePrefix = new Regex("^\\d*\\|");

        public static string GetValue(long value)
        {
            return value.ToString(CultureInfo.InvariantCulture);
        }

        public static string GetValue(double value)
        {
            return value.ToString("R", CultureInfo.InvariantCulture);
        }

        public static string GetValue(bool value)
        {
            return value ? "true" : "false";
        }

        /// <summary>
        /// A date as Solr holds it, 2011-05-20T16:30:00Z; the value is written as given.
        /// </summary>
        public static string GetValue(DateTime value)
        {
            return value.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Escapes a text value. A value that stands inside quotes (parseSpaces) keeps its spaces
        /// and syntax characters, and only backslashes and quotes are escaped; a term escapes every
        /// syntax character but the wildcards.
        /// </summary>
        public static string GetValue(string value, bool parseSpaces)
        {
            var escaped = new StringBuilder();
            foreach (char c in value ?? string.Empty)
            {
                if (parseSpaces ? (c == '\\' || c == '"') : SpecialCharacters.IndexOf(c) >= 0)
                {
                    escaped.Append('\\');
                }

                escaped.Append(c);
            }

            return escaped.ToString();
        }

        public static string GetFilterQuery(PropertyExpression property, string value)
        {
            return string.Format("{0}:\"{1}\"", property.Name, GetValue(value, true));
        }

        public static string GetFilterQuery(PropertyExpression property, long value)
        {
            return string.Format("{0}:{1}", property.Name, GetValue(value));
        }

        public static string GetFilterQuery(PropertyExpression property, double value)
        {
            return string.Format("{0}:{1}", property.Name, GetValue(value));
        }

        public static string GetFilterQuery(PropertyExpression property, DateTime value)
        {
            return string.Format("{0}:\"{1}\"", property.Name, GetValue(value));
        }

        public static string GetFilterQuery(PropertyExpression property, long lowerBound, long upperBound)
        {
            return string.Format("{0}:[{1} TO {2}]", property.Name, GetValue(lowerBound), GetValue(upperBound));
        }

        public static string GetFilterQuery(PropertyExpression property, double lowerBound, double upperBound)
        {
            return string.Format("{0}:[{1} TO {2}]", property.Name, GetValue(lowerBound), GetValue(upperBound));
        }

        public static string GetFilterQuery(PropertyExpression property, DateTime lowerBound, DateTime upperBound)
        {
            return string.Format("{0}:[{1} TO {2}]", property.Name, GetValue(lowerBound), GetValue(upperBound));
        }

        public static string RemoveLanguagePrefix(string value)
        {
            return value == null ? null : LanguagePrefix.Replace(value, string.Empty);
        }

        public static IEnumerable<string> RemoveLanguagePrefix(IEnumerable<string> values)
        {
            return values.Select(RemoveLanguagePrefix).ToList();
        }
    }
}
