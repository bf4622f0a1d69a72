namespace Jallavik.Cms.WebSearch.SearchQueryTypes
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Text.RegularExpressions;

    /// <summary>
    /// A weighted search text as the providers build it ("cats weight( 0.5 ) , dogs weight( 0.3 )")
    /// turned into the content index dialect: each word is looked for in the title and the
    /// contents with its weight, and the words are joined with "or", so that a document ranks by
    /// the weights of the words it holds.
    /// </summary>
    public class CiWeighted
    {
        private static readonly Regex WeightedTerm = new Regex(@"(""[^""]+""|[^\s(),""]+)\s+weight\(\s*([^\s)]+)\s*\)", RegexOptions.IgnoreCase);

        private readonly string text;

        public CiWeighted(string text)
        {
            this.text = text ?? string.Empty;
        }

        /// <summary>
        /// Whether the text gives any word a weight.
        /// </summary>
        public bool IsWeighted()
        {
            return WeightedTerm.IsMatch(this.text);
        }

        /// <summary>
        /// The weighted words in the content index dialect: "cats weight( 0.5 )" gives
        /// " ((@docTitle {weight value=0.5}cats) OR  (@Contents {weight value=0.5}cats)) ". The
        /// document type is the query's own "typed" part, so it is not repeated here.
        /// </summary>
        public string GetText(SearchDocumentType docType)
        {
            var terms = new List<string>();
            foreach (Match match in WeightedTerm.Matches(this.text))
            {
                double weight;
                string value = double.TryParse(match.Groups[2].Value, NumberStyles.Float, CultureInfo.InvariantCulture, out weight)
                    ? weight.ToString(CultureInfo.InvariantCulture)
                    : match.Groups[2].Value;
                string term = "{weight value=" + value + "}" + match.Groups[1].Value;
                terms.Add(" ((@docTitle " + term + ") OR  (@Contents " + term + ")) ");
            }

            return string.Join(" or ", terms);
        }
    }
}
