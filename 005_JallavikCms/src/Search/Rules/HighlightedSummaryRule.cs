/*
 * Rewrites a search result's highlighted summary. Results of content type 2 show their title
 * instead, and all other results have their engine markers turned into HTML and escaped tag text
 * removed. Nothing changes unless the result has all three columns read here.
 */
using Jallavik.Cms.Search.Expressions;
using System.Text.RegularExpressions;

namespace Jallavik.Cms.Search.Rules
{
    public class HighlightedSummaryRule : UrlResultRule
    {
        public HighlightedSummaryRule(Common.EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        public override void Process(SearchResultData result)
        {
            if (result.HasColumn(SearchContentProperty.HighlightedSummary) 
                && result.HasColumn(SearchContentProperty.ContentType)
                && result.HasColumn(SearchContentProperty.Title))
            {
                if (result[SearchContentProperty.ContentType] == 2)
                {
                    result[SearchContentProperty.HighlightedSummary] = result[SearchContentProperty.Title];
                }
                else
                {
                    result[SearchContentProperty.HighlightedSummary]
                        = StripHTMLFromSummary(result[SearchContentProperty.HighlightedSummary].ToString());
                }
            }
        }

        private string StripHTMLFromSummary(string summary)
        {
            // The marker tags become an ellipsis character reference and strong elements before
            // any escaped markup is stripped.
            return
                StripHtmlTags(summary.Replace("<ddd/>", "&#8230;").Replace("<c0>", "<strong>").Replace("</c0>",
                    "</strong>"));
        }

        private string StripHtmlTags(string html)
        {
            // These patterns match escaped tags (&lt;...&gt;), not raw tags, so the strong tags
            // added above stay in place.
            html = System.Text.RegularExpressions.Regex.Replace(html, "&lt;.*?&gt;", "");
            // Example: "a&gt; b &lt;i&gt;c &lt;u" loses "&lt;i&gt;" in the first pass, the leading
            // "a&gt;" here and the trailing "&lt;u" in the next pass, leaving " b c ".
            html = System.Text.RegularExpressions.Regex.Replace(html, "^(?!&lt;).*?&gt;", "");
            html = System.Text.RegularExpressions.Regex.Replace(html, "&lt;(?!&gt;).*?$", "");
            return html;
        }
    }
}
