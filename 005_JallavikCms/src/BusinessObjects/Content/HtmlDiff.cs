/*
 * Splits both HTML strings into tokens with one regex and skips the tokens the two versions share
 * at the start and at the end. A longest-common-subsequence table is then built only over the
 * changed middle, which keeps the table small when the edits are local. The walk over that table
 * writes shared tokens straight through and collects runs of differing tokens. Flush writes each
 * run as a marked deletion followed by a marked insertion. Build leaves the token arrays
 * unchanged, so calling it again gives the same text.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System.Collections.Generic;
    using System.Text;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Compares two versions of a content item's HTML word by word and builds one HTML that shows
    /// both: text only the old version has in &lt;del class="diffdel"&gt;, text only the new one
    /// has in &lt;ins class="diffins"&gt;, the rest as it is. Tags count as words; the new
    /// version's tags are kept and the removed ones dropped, so the result has the new markup.
    /// </summary>
    internal class HtmlDiff
    {
        /// <summary>
        /// Each match is one token: a whole tag, an entity, a word, a whitespace run, one
        /// punctuation character or a lone ampersand. The entity alternative comes before the lone
        /// ampersand, so "&amp;amp;" is a single token. For example, "Hi &lt;b&gt;there&lt;/b&gt;"
        /// gives Hi, space, &lt;b&gt;, there, &lt;/b&gt;.
        /// </summary>
        private static readonly Regex TokenPattern = new Regex(@"<[^>]*>|&[#\w]+;|\w+|\s+|[^\w\s<&]|&", RegexOptions.Compiled);

        private readonly string[] _oldTokens;
        private readonly string[] _newTokens;

        public HtmlDiff(string oldHtml, string newHtml)
        {
            _oldTokens = Tokenize(oldHtml);
            _newTokens = Tokenize(newHtml);
        }

        public string Build()
        {
            // Counts the shared leading tokens. For example, old "a b c" and new "a x c" (tokens
            // a, space, b, space, c) share a prefix of 2: a and the space.
            int prefix = 0;
            while (prefix < _oldTokens.Length && prefix < _newTokens.Length && _oldTokens[prefix] == _newTokens[prefix])
            {
                prefix++;
            }
            // The suffix is bounded by what is left after the prefix, so the two ranges never
            // overlap. In the example the suffix is 2 (space, c); for identical inputs the prefix
            // takes every token and the suffix stays 0.
            int suffix = 0;
            while (suffix < _oldTokens.Length - prefix && suffix < _newTokens.Length - prefix
                && _oldTokens[_oldTokens.Length - 1 - suffix] == _newTokens[_newTokens.Length - 1 - suffix])
            {
                suffix++;
            }

            var result = new StringBuilder();
            for (int i = 0; i < prefix; i++)
            {
                result.Append(_newTokens[i]);
            }
            // In the example the middle is old b against new x, which comes out as a del element
            // holding b followed by an ins element holding x.
            AppendMiddle(result, prefix, _oldTokens.Length - suffix, prefix, _newTokens.Length - suffix);
            for (int i = _newTokens.Length - suffix; i < _newTokens.Length; i++)
            {
                result.Append(_newTokens[i]);
            }
            return result.ToString();
        }

        /// <summary>The changed middle, by the longest common run of tokens.</summary>
        private void AppendMiddle(StringBuilder result, int oldStart, int oldEnd, int newStart, int newEnd)
        {
            int oldCount = oldEnd - oldStart;
            int newCount = newEnd - newStart;
            // common[i, j] is the length of the longest common subsequence of the old middle from
            // i and the new middle from j. The extra last row and column stay 0 for the empty
            // ends. The table grows with the product of the two middle lengths.
            var common = new int[oldCount + 1, newCount + 1];
            for (int i = oldCount - 1; i >= 0; i--)
            {
                for (int j = newCount - 1; j >= 0; j--)
                {
                    common[i, j] = _oldTokens[oldStart + i] == _newTokens[newStart + j]
                        ? common[i + 1, j + 1] + 1
                        : System.Math.Max(common[i + 1, j], common[i, j + 1]);
                }
            }

            var deleted = new List<string>();
            var inserted = new List<string>();
            int o = 0, n = 0;
            // Equal tokens flush any pending changes and are written as they are. Otherwise the
            // walk takes the step that keeps the longer common subsequence, preferring insertion
            // on a tie.
            while (o < oldCount || n < newCount)
            {
                if (o < oldCount && n < newCount && _oldTokens[oldStart + o] == _newTokens[newStart + n])
                {
                    Flush(result, deleted, inserted);
                    result.Append(_newTokens[newStart + n]);
                    o++;
                    n++;
                }
                else if (n < newCount && (o == oldCount || common[o, n + 1] >= common[o + 1, n]))
                {
                    inserted.Add(_newTokens[newStart + n++]);
                }
                else
                {
                    deleted.Add(_oldTokens[oldStart + o++]);
                }
            }
            // Writes the changes still pending at the end of the middle.
            Flush(result, deleted, inserted);
        }

        /// <summary>Writes a run of changes: the removed text, then the added text and tags.</summary>
        private static void Flush(StringBuilder result, List<string> deleted, List<string> inserted)
        {
            // Deletions come first, so a replaced word reads old then new.
            AppendMarked(result, deleted, "del", "diffdel", false);
            AppendMarked(result, inserted, "ins", "diffins", true);
            deleted.Clear();
            inserted.Clear();
        }

        /// <summary>
        /// Each tag ends the current text piece, so no del or ins element spans a tag. A removed
        /// tag is dropped; an added tag is written bare.
        /// </summary>
        private static void AppendMarked(StringBuilder result, List<string> tokens, string element, string cssClass, bool keepTags)
        {
            var text = new StringBuilder();
            foreach (string token in tokens)
            {
                if (IsTag(token))
                {
                    AppendText(result, text, element, cssClass);
                    if (keepTags)
                    {
                        result.Append(token);
                    }
                }
                else
                {
                    text.Append(token);
                }
            }
            AppendText(result, text, element, cssClass);
        }

        private static void AppendText(StringBuilder result, StringBuilder text, string element, string cssClass)
        {
            // Whitespace-only text is written unwrapped, so changed spacing never makes an
            // empty-looking del or ins.
            if (text.ToString().Trim().Length > 0)
            {
                result.Append('<').Append(element).Append(" class=\"").Append(cssClass).Append("\">")
                    .Append(text).Append("</").Append(element).Append('>');
            }
            else
            {
                result.Append(text);
            }
            // Empties the buffer for the next piece.
            text.Length = 0;
        }

        private static bool IsTag(string token)
        {
            // Only matches of the tag alternative begin with '<', so the first character marks a
            // tag.
            return token.Length > 1 && token[0] == '<';
        }

        private static string[] Tokenize(string html)
        {
            var tokens = new List<string>();
            // A null HTML is read as empty and gives no tokens.
            foreach (Match match in TokenPattern.Matches(html ?? string.Empty))
            {
                tokens.Add(match.Value);
            }
            return tokens.ToArray();
        }
    }
}
