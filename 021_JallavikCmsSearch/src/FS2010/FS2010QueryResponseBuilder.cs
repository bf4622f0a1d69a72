/*
 * Collects search output into one SearchResponseData through fluent Add calls and returns that
 * same object from Build. Result rows are wrapped, given similarity data when a document vector is
 * present, and have their highlighted summaries repaired for windows-1252 sources. Query terms
 * drive the suggested-results matching, so AddQueryTerms must run before AddSuggestedResults or
 * nothing is suggested. The spelling suggestion is rebuilt from the original query text using the
 * byte lists FS2010ExpressionVisitor wrote into annotation_class.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Data;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies.QueryService;

using PagingInfo = Jallavik.Cms.PagingInfo;
using Jallavik.Cms.Search.Query;

namespace Jallavik.Cms.Search.FS2010
{
    internal class FS2010QueryResponseBuilder : IRefinedQueryResponseBuilder<DataTable, EWFacet[]>
    {
        /// <summary>
        /// Captures each string(...) call in the suggestion text: the suggested group is the quoted
        /// word, allowing backslash escapes, an optional mode argument is skipped, and the original
        /// group holds the annotation_class byte list.
        /// </summary>
        private static readonly Regex SpellingSuggestionRegex = new Regex(@"string\(\s*""(?<suggested>([^""\\]*(\\.[^""\\]*)*))""\s*(?:,\s*mode\s*=\s*""(?:([^""\\]*(\\.[^""\\]*)*))""\s*)?,\s*annotation_class\s*=\s*""(?<original>([^""\\]*(\\.[^""\\]*)*))""\s*\)", RegexOptions.Compiled);
        private ISuggestedResults suggestedResultsManager;
        private SearchResponseData response;

        public FS2010QueryResponseBuilder(ISuggestedResults suggestedResultsManager)
        {
            this.suggestedResultsManager = suggestedResultsManager;
            this.response = new SearchResponseData();
            this.response.SuggestedResults = new List<SuggestedResultData>();
            this.response.Results = new List<SearchResultData>();
            this.response.Terms = new List<string>();
        }

        #region IRefinedQueryResponseBuilder<DataTable,EWFacetS> Members

        public IRefinedQueryResponseBuilder<DataTable, EWFacet[]> AddRefinementResults(EWFacet[] resultSet)
        {
            this.response.Facets = new Facets(FacetedResultsHelper.GetFacets(resultSet));
            return this;
        }

        public SearchResponseData Build()
        {
            return this.response;
        }

        #endregion

        #region IQueryResponseBuilder<DataTable> Members

        public IQueryResponseBuilder<DataTable> AddSpellingSuggestions(string original, string suggestion)
        {
            if (!string.IsNullOrWhiteSpace(suggestion))
            {
                string spellingSuggestion = original;
                foreach (Match m in SpellingSuggestionRegex.Matches(suggestion))
                {
                    if (m.Success && m.Groups["suggested"].Success && m.Groups["original"].Success)
                    {
                        string suggested = m.Groups["suggested"].Value;

                        // Parses the comma-separated decimals back into bytes; a non-numeric or
                        // out-of-range entry makes byte.Parse throw.
                        List<byte> bytes = m.Groups["original"].Value.Split(',').ToList().ConvertAll(c => byte.Parse(c));

                        string found = Encoding.UTF8.GetString(bytes.ToArray());
                        // Replaces every case-sensitive occurrence of the decoded original word;
                        // original helo world with
                        // string("hello",mode="simpleall",annotation_class="104,101,108,111")
                        // gives hello world.
                        spellingSuggestion = spellingSuggestion.Replace(found, suggested);
                    }
                }

                // A suggestion equal to the original ignoring case is reported as empty; a blank
                // suggestion leaves the field unset.
                this.response.SpellingSuggestion = (spellingSuggestion.ToLower() != original.ToLower()) ? spellingSuggestion : string.Empty;
            }

            return this;
        }

        public IQueryResponseBuilder<DataTable> AddElapsedTime(int milliseconds)
        {
            this.response.ElapsedTime = TimeSpan.FromMilliseconds(milliseconds);
            return this;
        }

        public IQueryResponseBuilder<DataTable> AddPagingInfo(PagingInfo pagingInfo, int totalRecords)
        {
            if (null == pagingInfo)
            {
                throw new ArgumentNullException("pagingInfo");
            }
            this.response.PagingInfo = pagingInfo;
            // Stores the caller's PagingInfo instance itself, so setting TotalRecords also changes
            // the caller's object.
            this.response.PagingInfo.TotalRecords = totalRecords;
            return this;
        }

        public IQueryResponseBuilder<DataTable> AddReleventResults(DataTable resultSet)
        {
            if (null == resultSet)
            {
                throw new ArgumentNullException("resultSet");
            }
            foreach (DataRow row in resultSet.Rows)
            {
                SearchResultData result = new SearchResultData(row);

                // Similarity data is attached only when the row has a non-null docvector column,
                // which the request builder asks for when similarity is enabled.
                if (result.HasColumn(FS2010Property.DocumentVector) && !result.IsNull(FS2010Property.DocumentVector))
                {
                    result.Similarity = new SimilarityResponseData()
                    {
                        SimilarityVector = new DocumentVector(result[FS2010Property.DocumentVector])
                    };
                }

                CleanSummary(result);

                this.response.Results.Add(result);
            }

            return this;
        }

        public IQueryResponseBuilder<DataTable> AddSuggestedResults()
        {
            if (null != this.response.Terms && this.response.Terms.Count > 0)
            {
                // Runs only when terms were added earlier; otherwise the suggested results stay
                // empty.
                var resultsets = this.suggestedResultsManager.GetList(true);

                foreach (SuggestedResultSet resultSet in resultsets)
                {
                    foreach (string phrase in resultSet.Phrases)
                    {
                        string[] words = phrase.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);

                        bool shouldShow = true;

                        // Each space-separated word of the phrase, trimmed and lowercased, must be
                        // a term, and the loop stops at the first miss; a phrase with no words
                        // passes.
                        for (int i = 0; shouldShow && i < words.Length; i++)
                        {
                            shouldShow &= response.Terms.Contains(words[i].Trim().ToLowerInvariant());
                        }

                        shouldShow |= response.Terms.Contains(phrase);    //for situations where whole phrase is indexed


                        if (shouldShow)
                        {
                            foreach (SuggestedResult s in resultSet.SuggestedResults)
                            {
                                var suggestedResultSet = new SuggestedResultData
                                {
                                    Description = s.Description,
                                    Title = s.Title,
                                    Url = s.Url
                                };

                                // Duplicates across phrases and sets are skipped through the
                                // list's Contains, which relies on SuggestedResultData equality.
                                if (!this.response.SuggestedResults.Contains(suggestedResultSet))
                                {
                                    this.response.SuggestedResults.Add(suggestedResultSet);
                                }
                            }
                        }
                    }
                }
            }
            return this;
        }

        public IQueryResponseBuilder<DataTable> AddQueryTerms(List<string> terms)
        {
            // Appends as given, without the duplicate check the expression overload uses; a null
            // list throws.
            response.Terms.AddRange(terms);
            return this;
        }

        public IQueryResponseBuilder<DataTable> AddQueryTerms(Expression expression)
        {
            if (null == expression)
            {
                throw new ArgumentNullException("expression");
            }
            FS2010TermVisitor tv = new FS2010TermVisitor();
            // Terms come from FS2010TermVisitor, and each is added once.
            foreach (string s in tv.Tokenize(expression))
            {
                if (!response.Terms.Contains(s))
                {
                    response.Terms.Add(s);
                }
            }
            return this;
        }

        #endregion

        private static void CleanSummary(SearchResultData result)
        {
            if (result.HasColumn(FS2010Property.CharSet) && !result.IsNull(FS2010Property.CharSet) &&
                result.HasColumn(SearchContentProperty.HighlightedSummary) && !result.IsNull(SearchContentProperty.HighlightedSummary))
            {

                string charSet = result[FS2010Property.CharSet];

                // Only windows-1252, in any letter case, triggers the repair.
                if (!string.IsNullOrWhiteSpace(charSet) && charSet.ToLower() == "windows-1252")
                {
                    // Re-encodes the summary to windows-1252 bytes and reads them as UTF-8,
                    // undoing text whose UTF-8 bytes were read as windows-1252, so Ã© becomes é;
                    // byte sequences that aren't valid UTF-8 decode to the replacement character,
                    // which is then removed.
                    byte[] bytes = Encoding.GetEncoding(1252).GetBytes(result[SearchContentProperty.HighlightedSummary]);
                    string s = Encoding.UTF8.GetString(bytes);
                    result[SearchContentProperty.HighlightedSummary] = s.Replace("�", string.Empty);
                }
            }
        }
    }
}
