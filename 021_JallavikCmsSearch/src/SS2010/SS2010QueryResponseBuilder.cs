namespace Jallavik.Cms.Search.SS2010
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Text.RegularExpressions;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// The response builder class for SS2010.  This class
    /// is responsible for building the SearchResponseData
    /// object for a SS2010 query.
    /// </summary>
    internal class SS2010QueryResponseBuilder : IQueryResponseBuilder<DataTable>
    {
        #region Fields

        /// <summary>
        /// The suggested results manager to use to resolve
        /// what suggested results are relevant to an incoming
        /// search response.
        /// </summary>
        private ISuggestedResults suggestedResultsManager;

        /// <summary>
        /// The response that is getting built.
        /// </summary>
        private SearchResponseData response;
        #endregion // Fields

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the 
        /// SS2010QueryResponseBuilder class.
        /// </summary>
        /// <param name="suggestedResultsManager">
        /// The suggested results manager to use during the
        /// creation of an SS2010QueryResponseBuilder.
        /// </param>
        public SS2010QueryResponseBuilder(ISuggestedResults suggestedResultsManager)
        {
            // The collections are created up front so every Add method can append without a null
            // check, and calling Build before any Add returns empty lists rather than nulls.
            this.suggestedResultsManager = suggestedResultsManager;
            this.response = new SearchResponseData();
            this.response.SuggestedResults = new List<SuggestedResultData>();
            this.response.Facets = new Facets();
            this.response.Results = new List<SearchResultData>();
            this.response.Terms = new List<string>();
        }
        #endregion // Constructor

        #region Public Methods

        /// <summary>
        /// Builds the SS2010 QueryResponse object.
        /// </summary>
        /// <returns>The QueryReponse object.</returns>
        public SearchResponseData Build()
        {
            // Returns the same instance the Add methods write to, so calls made after Build still
            // change the returned object.
            return this.response;
        }

        /// <summary>
        /// Use this method to add spelling suggestions to the
        /// response.
        /// </summary>
        /// <param name="original">The original query.</param>
        /// <param name="suggestion">
        /// The suggested correction.
        /// </param>
        /// <returns>A response builder instance.</returns>
        public IQueryResponseBuilder<DataTable> AddSpellingSuggestions(string original, string suggestion)
        {
            // A missing suggestion becomes an empty string, so SpellingSuggestion is never null
            // after this call.
            if (suggestion == null)
            {
                suggestion = string.Empty;
            }

            // We need to clear any suggestions that are quoted.
            Regex quote = new Regex("^\"(.*)\"$", RegexOptions.CultureInvariant | RegexOptions.Multiline);

            // Trim runs first so the anchors can reach the quotes. Multiline lets ^ and $ match at
            // each line, and only a line wholly inside quotes loses them: "red car" gives red car,
            // "red" car stays as it is, and the greedy group turns "a" "b" into a" "b.
            this.response.SpellingSuggestion = quote.Replace(suggestion.Trim(), "$1");

            return this;
        }

        /// <summary>
        /// Use this method to add in the elapsed time of the 
        /// search query.
        /// </summary>
        /// <param name="milliseconds">
        /// The number of milliseconds that the search query
        /// took.
        /// </param>
        /// <returns>A response builder instance.</returns>
        public IQueryResponseBuilder<DataTable> AddElapsedTime(int milliseconds)
        {
            this.response.ElapsedTime = TimeSpan.FromMilliseconds(milliseconds);

            return this;
        }

        /// <summary>
        /// Use this method to add paging information to the
        /// response.
        /// </summary>
        /// <param name="totalRecords">
        /// The total number of records that can be returned by
        /// the query.
        /// </param>
        /// <param name="pagingInfo">The paging information to use</param>
        /// <returns>A queryt response instance.</returns>
        public IQueryResponseBuilder<DataTable> AddPagingInfo(PagingInfo pagingInfo, int totalRecords)
        {
            if (pagingInfo == null)
            {
                throw new ArgumentNullException("pagingInfo");
            }

            // The caller's PagingInfo object is kept, not copied, and its TotalRecords is
            // overwritten.
            this.response.PagingInfo = pagingInfo;
            this.response.PagingInfo.TotalRecords = totalRecords;
            return this;
        }

        /// <summary>
        /// Use this method to add the query terms for the
        /// search.
        /// </summary>
        /// <param name="expression">
        /// The user specified query.
        /// </param>
        /// <returns>The response builder instance.</returns>
        public IQueryResponseBuilder<DataTable> AddQueryTerms(Expression expression)
        {
            // A null expression adds nothing. Terms are appended in visit order, skipping any
            // already present, including ones added by the list overload.
            if (expression != null)
            {
                // Build the terms based on the user provided query.
                SS2010TermVisitor visitor = new SS2010TermVisitor();
                foreach (string term in visitor.Tokenize(expression))
                {
                    if (!this.response.Terms.Contains(term))
                    {
                        this.response.Terms.Add(term);
                    }
                }
            }

            return this;
        }

        /// <summary>
        /// Use this method to add terms to the response.
        /// </summary>
        /// <param name="terms">
        /// The list of terms to add to the response object.
        /// </param>
        /// <returns>A response builder instance.</returns>
        public IQueryResponseBuilder<DataTable> AddQueryTerms(List<string> terms)
        {
            // Terms from this list are appended as given, with no lowercasing and no duplicate
            // check, unlike the expression overload.
            if (terms == null)
            {
                throw new ArgumentNullException("terms");
            }

            // Add the user terms to the terms collection.
            this.response.Terms.AddRange(terms);
            return this;
        }

        /// <summary>
        /// Use this method to add relevent results to the 
        /// response.
        /// </summary>
        /// <param name="resultSet">
        /// The result set from the SS2010 query.
        /// </param>
        /// <returns>A response builder instance.</returns>
        public IQueryResponseBuilder<DataTable> AddReleventResults(DataTable resultSet)
        {
            if (resultSet == null)
            {
                throw new ArgumentNullException("resultSet");
            }

            // Build the result objects.
            foreach (DataRow resultRow in resultSet.Rows)
            {
                // One result per row, in table order, appended after any earlier results; an empty
                // table adds nothing.
                this.response.Results.Add(new SearchResultData(resultRow));
            }

            return this;
        }

        /// <summary>
        /// Use this method to add suggested results that 
        /// are relevent to the query's response.
        /// </summary>
        /// <returns>A response builder instance.</returns>
        public IQueryResponseBuilder<DataTable> AddSuggestedResults()
        {
            // Determine which suggested results are relevant.
            if (this.response.Terms != null && this.response.Terms.Count > 0)
            {
                // We need to match the suggested result sets to the terms
                // specified by the user.  If the suggested phrases of a 
                // suggested result set contain any of the terms that the
                // user entered then we add the suggested results of that
                // particular suggested result set.
                foreach (SuggestedResultSet set in this.suggestedResultsManager.GetList())
                {
                    // Run this after the AddQueryTerms calls: with no terms the outer check skips
                    // all matching and nothing is added.
                    foreach (string phrase in set.Phrases)
                    {
                        // Only single spaces separate tokens and empty entries are dropped, so
                        // "annual  report" yields annual and report; tabs are not separators.
                        string[] tokens = 
                            phrase.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
                        // A phrase of only spaces yields no tokens, so add stays true and its set
                        // matches any non-empty term list.
                        bool add = true;

                        // Every token, lowercased, must be a term, and the loop stops at the first
                        // miss. Example: the phrase Annual Report matches the terms annual and
                        // report in either query order.
                        for (int i = 0; add && i < tokens.Length; i++)
                        {
                            add &= this.response.Terms.Contains(tokens[i].Trim().ToLowerInvariant());
                        }

                        // Otherwise the whole phrase may match one term, compared as written,
                        // without trimming or lowercasing.
                        add |= this.response.Terms.Contains(phrase);

                        // Check to see if this set of suggested results
                        // applies to this user's search.
                        if (add)
                        {
                            // Add these results to the response.
                            foreach (SuggestedResult result in set.SuggestedResults)
                            {
                                // Convert this suggested result from a suggested 
                                // results setting to an instance that can exist
                                // in the API.
                                var resultApi =
                                    new SuggestedResultData()
                                    {
                                        Description = result.Description,
                                        Title = result.Title,
                                        Url = result.Url
                                    };

                                // Avoid duplicates.
                                if (!this.response.SuggestedResults.Contains(resultApi))
                                {
                                    this.response.SuggestedResults.Add(resultApi);
                                }
                            }
                        }
                    }
                }
            }

            return this;
        }
        #endregion Public Methods
    }
}
