/*
 * Turns the pieces of a Solr query answer into one SearchResponseData. The constructor indexes the
 * criteria's return properties by name and starts a response with empty results, paging and term
 * lists. Callers then feed data through the Add methods, each of which returns the same builder so
 * calls can be chained. Some steps depend on earlier ones: AddSuggestedResults reads the terms, so
 * AddQueryTerms must come first, and Build matches stored highlights against results already
 * added, so AddReleventResults must precede Build.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Jallavik.Cms;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies.SolrQueryService;

namespace Jallavik.Cms.Search.Solr
{
    internal class SolrQueryResponseBuilder : IRefinedQueryResponseBuilder<ICollection<SolrResult>, SolrFacets>
    {
        /// <summary>
        /// Follows every snippet in the joined summary, so snippets "a" and "b" produce "a
        /// &lt;ddd/&gt;b &lt;ddd/&gt;".
        /// </summary>
        private const string HighlightDelimiter = "<ddd/>";
        private SearchResponseData response;
        private SolrSettingsData settings;
        /// <summary>
        /// Maps each requested property name to its expression; ToSearchResultData uses it both as
        /// the set of fields to keep and to pick each field's conversion.
        /// </summary>
        private Dictionary<string, PropertyExpression> propertyMap;
        /// <summary>
        /// Held until Build, because snippets are matched to results by id only after all results
        /// are in.
        /// </summary>
        private SolrHighlights highlights;
        private KeywordSearchCriteria criteria;
        private ISuggestedResults suggestedResultsManager;

        /// <summary>
        /// The result property that PrepareHighlights fills with the joined snippet text.
        /// </summary>
        private static readonly StringPropertyExpression highlightProperty = PropertyExpression.CreateStringProperty("hithighlightedsummary");

        /// <summary>
        /// Words never replaced and never used as a replacement in spelling suggestions; both sides
        /// are lowercased before the check.
        /// </summary>
        private static readonly List<String> spellcheckBlacklist = new List<String> { "and", "or" };

        public SolrQueryResponseBuilder(SearchSettingsData settingsData, KeywordSearchCriteria criteria) : this(settingsData, criteria, null) { }

        public SolrQueryResponseBuilder(SearchSettingsData settingsData, KeywordSearchCriteria criteria, ISuggestedResults suggestedResults)
        {
            if (settingsData == null)
            {
                throw new ArgumentNullException("settingsData");
            }

            if (criteria == null)
            {
                throw new ArgumentNullException("criteria");
            }

            // The provider settings are derived here; their IdField is the key later used to find
            // each result's highlights.
            this.settings = SolrSettingsData.Create(settingsData);
            this.criteria = criteria;
            this.suggestedResultsManager = suggestedResults;
            this.propertyMap = new Dictionary<string, PropertyExpression>();
            foreach (PropertyExpression returnProperty in criteria.ReturnProperties)
            {
                // Dictionary.Add throws ArgumentException if two return properties share a name.
                this.propertyMap.Add(returnProperty.Name, returnProperty);
            }
            this.response = new SearchResponseData()
                                {
                                    Results = new List<SearchResultData>(),
                                    PagingInfo = new PagingInfo(),
                                    Terms = new List<string>()
                                };
        }

        /// <summary>
        /// Highlights are applied here rather than in AddHighlights so that every result added
        /// beforehand gets its summary; calling Build again re-runs that step and overwrites each
        /// summary.
        /// </summary>
        public SearchResponseData Build()
        {
            this.PrepareHighlights();
            return this.response;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddSpellingSuggestions(string original, string suggestion)
        {
            // A null or whitespace suggestion is ignored and leaves any earlier suggestion in
            // place.
            if (!string.IsNullOrWhiteSpace(suggestion))
            {
                this.response.SpellingSuggestion = suggestion;
            }

            return this;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddSpellingSuggestions(string original, SolrSpellCheckResults spellCheckResults)
        {
            if (spellCheckResults != null && spellCheckResults.SpellChecks != null
                && spellCheckResults.SpellChecks.Count > 0 && !string.IsNullOrWhiteSpace(original))
            {
                // Corrections are applied one after another to a copy of the original. For
                // example, "teh cat and dgo" with checks teh→the, and→x and dgo→dog becomes "the
                // cat and dog"; the "and" check is skipped because of the blacklist.
                string suggestion = original;
                foreach (SolrSpellCheckResult result in spellCheckResults.SpellChecks)
                {
                    if (result.Suggestions != null && result.Suggestions.Count > 0 &&
                        !string.IsNullOrWhiteSpace(result.Query) &&
                        !spellcheckBlacklist.Contains(result.Query.ToLower()))
                    {
                        // Only the first suggestion of each check is considered.
                        string testQuery = result.Suggestions.First();
                        if(!spellcheckBlacklist.Contains(testQuery.ToLower()))
                        {
                            // string.Replace swaps every occurrence of the flagged text in the
                            // working string.
                            suggestion = suggestion.Replace(result.Query, result.Suggestions.First());
                        }

                    }
                }
                // An unchanged query produces no suggestion; a changed one goes through the string
                // overload, which applies the whitespace check.
                if (original != suggestion)
                {
                    this.AddSpellingSuggestions(original, suggestion);
                }
            }
            return this;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddElapsedTime(int milliseconds)
        {
            // Converts the whole-millisecond count into a TimeSpan, so 1500 becomes 1.5 seconds.
            this.response.ElapsedTime = TimeSpan.FromMilliseconds(milliseconds);
            return this;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddPagingInfo(PagingInfo pagingInfo, int totalRecords)
        {
            if(pagingInfo == null)
            {
                throw new ArgumentNullException("pagingInfo");
            }
            // TotalRecords is set on the stored paging object, replacing whatever total it
            // carried.
            this.response.PagingInfo = pagingInfo;
            this.response.PagingInfo.TotalRecords = totalRecords;
            return this;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddReleventResults(ICollection<SolrResult> resultSet)
        {
            // A null set adds nothing; repeated calls append, keeping Solr's order.
            if(resultSet != null)
            {
                foreach(var solrResult in resultSet)
                {
                    this.response.Results.Add(this.ToSearchResultData(solrResult));
                }
            }
            return this;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddSuggestedResults()
        {
            if (this.suggestedResultsManager != null && this.response.Terms != null && this.response.Terms.Count > 0)
            {
                // Adds nothing when the builder was made with the two-argument constructor, since
                // the manager is then null.
                List<SuggestedResultSet> suggestedResultSets = suggestedResultsManager.GetList(true);
                if (suggestedResultSets != null)
                {
                    foreach (SuggestedResultSet resultSet in suggestedResultSets)
                    {
                        foreach (string phrase in resultSet.Phrases)
                        {
                            // A phrase matches when each of its space-separated words, trimmed and
                            // lowercased, is among the terms. For example, "Solar Panels" matches
                            // terms ["solar", "panels", "cost"]. A phrase made only of spaces has
                            // no tokens and so counts as a match.
                            string[] tokens = phrase.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
                            bool phraseMatch = true;
                            for (int i = 0; phraseMatch && i < tokens.Length; i++)
                            {
                                // List.Contains compares exactly, so a term stored in upper case
                                // never matches a lowercased token.
                                phraseMatch &= this.response.Terms.Contains(tokens[i].Trim().ToLowerInvariant());
                            }
                            // The whole phrase, uncased, also counts if it was stored as a single
                            // term.
                            phraseMatch |= this.response.Terms.Contains(phrase);
                            if (phraseMatch)
                            {
                                foreach (var suggestedResult in resultSet.SuggestedResults)
                                {
                                    SuggestedResultData suggestedResultData = new SuggestedResultData()
                                    {
                                        Description = suggestedResult.Description,
                                        Title = suggestedResult.Title,
                                        Url = suggestedResult.Url
                                    };
                                    // The check uses SuggestedResultData's own equality, so a
                                    // result that is reached through several matching phrases is
                                    // added only when that equality treats it as new.
                                    if (!this.response.SuggestedResults.Contains(suggestedResultData))
                                    {
                                        this.response.SuggestedResults.Add(suggestedResultData);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return this;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddQueryTerms(List<string> terms)
        {
            // A null list throws from Where. Terms already in the response are skipped, and the
            // comparison is exact and case-sensitive.
            this.response.Terms.AddRange(terms.Where(s => !this.response.Terms.Contains(s)));
            return this;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddQueryTerms(Jallavik.Cms.Search.Expressions.Expression expression)
        {
            if (expression == null)
            {
                throw new ArgumentNullException("expression");
            }

            // Pulls the searchable words out of the expression tree; terms already in the response
            // are not added again.
            SolrTermVisitor visitor = new SolrTermVisitor();
            foreach (string term in visitor.Tokenize(expression))
            {
                if (!this.response.Terms.Contains(term))
                {
                    this.response.Terms.Add(term);
                }
            }
            return this;
        }

        public IQueryResponseBuilder<ICollection<SolrResult>> AddHighlights(SolrHighlights highlights)
        {
            // Replaces any earlier highlights; nothing is applied until Build.
            this.highlights = highlights;
            return this;
        }

        public IRefinedQueryResponseBuilder<ICollection<SolrResult>, SolrFacets> AddRefinementResults(SolrFacets solrFacets)
        {
            // Without Solr facets or refinement items the response's Facets are left untouched;
            // otherwise they are rebuilt from scratch on each call.
            if (solrFacets != null && this.criteria.Refinement != null && this.criteria.Refinement.Items != null)
            {
                List<Facet<PropertyExpression>> facets = new List<Facet<PropertyExpression>>();
                foreach (RefinementInfo refinement in this.criteria.Refinement.Items)
                {
                    // Each refinement yields a facet only when Solr returned data under its
                    // property name and its specification type fits the property's type (string,
                    // date, decimal or integer). A mismatched specification is skipped silently,
                    // and facets keep the order of the refinement items.
                    if (solrFacets.Data.ContainsKey(refinement.Property.Name))
                    {
                        if (refinement.Property is StringPropertyExpression || refinement.Property is StringMultiValuePropertyExpression)
                        {
                            StringRefinementSpecification spec = refinement.Specification as StringRefinementSpecification;
                            if (spec != null)
                            {
                                facets.Add(SolrFacetTransformer.Get(spec, solrFacets.Data[refinement.Property.Name]));
                            }
                        }
                    }

                    if (solrFacets.Data.ContainsKey(refinement.Property.Name))
                    {
                        if (refinement.Property is DatePropertyExpression || refinement.Property is DateMultiValuePropertyExpression)
                        {
                            DateRefinementSpecification spec = refinement.Specification as DateRefinementSpecification;
                            if (spec != null)
                            {
                                facets.Add(SolrFacetTransformer.Get(spec, solrFacets.Data[refinement.Property.Name]));
                            }
                        }
                    }

                    if (solrFacets.Data.ContainsKey(refinement.Property.Name))
                    {
                        if (refinement.Property is DecimalPropertyExpression || refinement.Property is DecimalMultiValuePropertyExpression)
                        {
                            DecimalRefinementSpecification spec = refinement.Specification as DecimalRefinementSpecification;
                            if (spec != null)
                            {
                                facets.Add(SolrFacetTransformer.Get(spec, solrFacets.Data[refinement.Property.Name]));
                            }
                        }
                    }
                    if (solrFacets.Data.ContainsKey(refinement.Property.Name))
                    {
                        if (refinement.Property is IntegerPropertyExpression || refinement.Property is IntegerMultiValuePropertyExpression)
                        {
                            IntegerRefinementSpecification spec = refinement.Specification as IntegerRefinementSpecification;
                            if (spec != null)
                            {
                                facets.Add(SolrFacetTransformer.Get(spec, solrFacets.Data[refinement.Property.Name]));
                            }
                        }
                    }
                }
                // Overwrites any facets set by an earlier call.
                this.response.Facets = new Facets(facets);
            }

            return this;
        }

        private SearchResultData ToSearchResultData(SolrResult d)
        {
            // Every requested property starts as null, so a result has all keys even when Solr
            // omitted a field.
            Dictionary<string, object> data = new Dictionary<string, object>();
            foreach (var property in this.propertyMap.Keys)
            {
                data.Add(property, null);
            }

            SearchResultData searchResultData = new SearchResultData(data);
            foreach (var document in d.Fields)
            {
                // Fields Solr returned but the criteria did not request are dropped.
                if (!this.propertyMap.ContainsKey(document.Name))
                {
                    continue;
                }
                PropertyExpression propertyExpression = this.propertyMap[document.Name];

                if (propertyExpression is RankPropertyExpression)
                {
                    // The score is scaled to a long by multiplying by 10000 and flooring, so
                    // 0.12345 becomes 1234.
                    searchResultData[document.Name] = Convert.ToInt64(Math.Floor(Convert.ToDouble(document.Value) * 10000));
                }
                else if (propertyExpression is BooleanPropertyExpression || propertyExpression is BooleanMultiValuePropertyExpression)
                {
                    // Single or multi-valued is decided by the runtime value rather than the
                    // expression type, so a single-value property that arrives as a list is stored
                    // as an enumerable.
                    if (this.IsMultiValue(document.Value))
                    {
                        searchResultData[document.Name] = this.ToBooleanEnumerable(document);
                    }
                    else
                    {
                        searchResultData[document.Name] = Convert.ToBoolean(document.Value);
                    }
                }
                else if (propertyExpression is DatePropertyExpression || propertyExpression is DateMultiValuePropertyExpression)
                {
                    if (this.IsMultiValue(document.Value))
                    {
                        searchResultData[document.Name] = this.ToDateEnumerable(document);
                    }
                    else
                    {
                        searchResultData[document.Name] = Convert.ToDateTime(document.Value);
                    }
                }
                else if (propertyExpression is DecimalPropertyExpression || propertyExpression is DecimalMultiValuePropertyExpression)
                {
                    if (this.IsMultiValue(document.Value))
                    {
                        searchResultData[document.Name] = this.ToDecimalEnumerable(document);
                    }
                    else
                    {
                        // Decimal properties are stored as double, not decimal.
                        searchResultData[document.Name] = Convert.ToDouble(document.Value);
                    }
                }
                else if (propertyExpression is IntegerPropertyExpression || propertyExpression is IntegerMultiValuePropertyExpression)
                {
                    if (this.IsMultiValue(document.Value))
                    {
                        searchResultData[document.Name] = this.ToIntegerEnumerable(document);
                    }
                    else
                    {
                        searchResultData[document.Name] = Convert.ToInt64(document.Value);
                    }
                }
                else if (propertyExpression is StringPropertyExpression || propertyExpression is StringMultiValuePropertyExpression)
                {
                    if (this.IsMultiValue(document.Value))
                    {
                        searchResultData[document.Name] = this.ToStringEnumerable(document);
                    }
                    else
                    {
                        searchResultData[document.Name] = Convert.ToString(document.Value);
                    }

                }
            }
            return searchResultData;
        }

        private bool IsMultiValue(object value)
        {
            // A list of boxed objects qualifies, while a string does not, because it enumerates
            // chars rather than objects.
            return value is IEnumerable<object>;
        }

        private IEnumerable<bool> ToBooleanEnumerable(SolrResultField resultField)
        {
            var result = new List<bool>();
            IEnumerable<object> enumerable = resultField.Value as IEnumerable<object>;
            if (enumerable != null)
            {
                foreach (object entry in enumerable)
                {
                    // Null entries become a default value (false here, 0, 0.0, DateTime.MinValue
                    // or null in the sibling methods), so the output list keeps the source's
                    // length and positions.
                    if (entry == null)
                    {
                        result.Add(false);
                    }
                    else
                    {
                        result.Add(Convert.ToBoolean(entry));
                    }
                }
            }
            return result;
        }

        private IEnumerable<long> ToIntegerEnumerable(SolrResultField resultField)
        {
            var result = new List<long>();
            IEnumerable<object> enumerable = resultField.Value as IEnumerable<object>;
            if (enumerable != null)
            {
                foreach (object entry in enumerable)
                {
                    if (entry == null)
                    {
                        result.Add(0);
                    }
                    else
                    {
                        result.Add(Convert.ToInt64(entry));
                    }
                }
            }
            return result;
        }

        private IEnumerable<double> ToDecimalEnumerable(SolrResultField resultField)
        {
            var result = new List<double>();
            IEnumerable<object> enumerable = resultField.Value as IEnumerable<object>;
            if (enumerable != null)
            {
                foreach (object entry in enumerable)
                {
                    if (entry == null)
                    {
                        result.Add(0.0);
                    }
                    else
                    {
                        result.Add(Convert.ToDouble(entry));
                    }
                }
            }
            return result;
        }

        private IEnumerable<DateTime> ToDateEnumerable(SolrResultField resultField)
        {
            var result = new List<DateTime>();
            IEnumerable<object> enumerable = resultField.Value as IEnumerable<object>;
            if (enumerable != null)
            {
                foreach (object entry in enumerable)
                {
                    if (entry == null)
                    {
                        result.Add(DateTime.MinValue);
                    }
                    else
                    {
                        result.Add(Convert.ToDateTime(entry));
                    }
                }
            }
            return result;
        }

        private IEnumerable<string> ToStringEnumerable(SolrResultField resultField)
        {
            var result = new List<string>();
            IEnumerable<object> enumerable = resultField.Value as IEnumerable<object>;
            if (enumerable != null)
            {
                foreach (object entry in enumerable)
                {
                    if (entry == null)
                    {
                        result.Add(null);
                    }
                    else
                    {
                        result.Add(Convert.ToString(entry));
                    }
                }
            }
            return result;
        }

        private void PrepareHighlights()
        {
            // With no highlight data, the summary property is never set on any result.
            if (this.highlights != null && this.highlights.Data != null && this.highlights.Data.Count > 0)
            {
                foreach (SearchResultData resultData in this.response.Results)
                {
                    StringBuilder result = new StringBuilder();
                    // A result without the id field, or whose id has no highlight entry, still
                    // gets an empty summary string.
                    if (resultData.HasProperty(this.settings.IdField))
                    {
                        // A null id is looked up under the empty-string key.
                        object id = resultData[this.settings.IdField] ?? string.Empty;
                        if (this.highlights.Data.ContainsKey(id.ToString()))
                        {
                            SolrHighlight highlight = this.highlights.Data[id.ToString()];
                            // Snippets from every highlighted field are joined in dictionary
                            // order, each one stripped of its language prefix and followed by the
                            // delimiter.
                            foreach (string key in highlight.Data.Keys)
                            {
                                foreach (string entry in highlight.Data[key])
                                {
                                    result.AppendFormat("{0} {1}", SolrFormatter.RemoveLanguagePrefix(entry), HighlightDelimiter);
                                }
                            }
                        }
                    }
                    resultData[highlightProperty] = result.ToString();
                }
            }
        }

        /// <summary>
        /// Builds one bucket per facet value with its count, each carrying a refinement query such
        /// as category:"News" for property "category" and key "News".
        /// </summary>
        private StringFacet GetStringFacet(PropertyExpression p, SolrFacet f)
        {
            StringFacet facet = new StringFacet(p);
            foreach (string key in f.Data.Keys)
            {
                UniqueFacetBucket<string> bucket = new UniqueFacetBucket<string>(key, f.Data[key]);
                bucket.Refinement = new Refinement(p, String.Format("{0}:\"{1}\"", p.Name, key));
                facet.Buckets.Add(bucket);
            }
            return facet;
        }
    }
}
