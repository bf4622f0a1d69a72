namespace Jallavik.Cms.Search.Solr
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.Proxies.SolrQueryService;

    /// <summary>
    /// Encapsulates the parameters specified by an Jallavik query response so that it can be used by a Solr search query.
    /// </summary>
    internal class SolrQueryRequestBuilder : IQueryRequestBuilder<SolrRequest>
    {
        /// <summary>
        /// The highlight property. 
        /// </summary>
        private static readonly StringPropertyExpression highlightProperty = PropertyExpression.CreateStringProperty("hithighlightedsummary");
        
        /// <summary>
        /// The Solr settings needed to create the request. 
        /// </summary>
        private readonly SolrSettingsData settings;

        /// <summary>
        /// Data container for the Solr request.
        /// </summary>
        private readonly SolrRequest request;

        /// <summary>
        /// Holds the text corresponding to the query.
        /// </summary>
        private string queryText;

        /// <summary>
        /// Holds the query expression to be used in the search.
        /// </summary>
        private Expression expressionTree;

        /// <summary>
        /// Initializes a new instance of the <see cref="SolrQueryRequestBuilder"/> class.
        /// </summary>
        /// <param name="searchSettingsData">The search settings data. </param>
        /// <exception cref="ArgumentNullException">The argument cannot be null.</exception>
        public SolrQueryRequestBuilder(SearchSettingsData searchSettingsData)
        {
            if (searchSettingsData == null)
            {
                throw new ArgumentNullException("searchSettingsData");
            }

            // The builder fills one request object across all Add calls, so a single instance
            // builds one request.
            this.request = new SolrRequest();
            // Query terms are joined with AND unless a caller turns this off before Build.
            this.ImplicitAnd = true;
            this.settings = SolrSettingsData.Create(searchSettingsData);
        }

        /// <summary>
        /// Gets or sets EnableStemming.
        /// </summary>
        public bool EnableStemming { get; set; }

        /// <summary>
        /// Gets or sets ImplicitAnd.
        /// </summary>
        public bool ImplicitAnd { get; set; }

        /// <summary>
        /// Gets or sets IncludeSpecialTermResults.
        /// </summary>
        public bool IncludeSpecialTermResults { get; set; }
        #region IQueryRequestBuilder<SolrRequest> Members
        #region Public Methods and Operators
        /// <summary>
        /// Builds a SOLR-compatible request string.
        /// </summary>
        /// <param name="language">
        /// Provides the language filter
        /// </param>
        /// <returns>
        /// The SOLR-compatible format request string.
        /// </returns>
        public SolrRequest Build(int language)
        {
            Expression expression;
            return this.Build(language, out expression);
        }

        /// <summary>
        /// Builds a SOLR-compatible request string.
        /// </summary>
        /// <param name="language">
        /// Provides the language filter
        /// </param>
        /// <param name="expression">
        /// The expression used for building the Solr request.
        /// </param>
        /// <returns>
        /// The SOLR-compatible format request string.
        /// </returns>
        public SolrRequest Build(int language, out Expression expression)
        {
            Expression queryExpression = null;
            // Empty or whitespace-only text matches all documents. Later steps compare against
            // this same "*:*" literal to tell that no text was given.
            if (string.IsNullOrWhiteSpace(this.queryText))
            {
                this.request.Query = "*:*";
            }
            else
            {
                QueryCompiler compiler = new QueryCompiler();
                queryExpression = compiler.Compile(this.queryText, language, this.ImplicitAnd);

                if (queryExpression == null)
                {
                    // The compiler returns null rather than throwing on text it cannot parse, so
                    // null is turned into an exception here.
                    throw new MalformedExpressionException("The specified query text is malformed.");
                }

                SolrTransformVisitor transformVisitor = new SolrTransformVisitor();
                SolrExpressionVisitor visitor = new SolrExpressionVisitor(language);

                // The tree is rewritten first and the Solr visitor renders the rewritten tree, not
                // the one the compiler produced.
                transformVisitor.Transform(queryExpression);
                visitor.Visit(transformVisitor.Tree);

                this.request.Query = visitor.ToString();
            }
            
            if (this.expressionTree != null)
            {
                SolrTransformVisitor transformVisitor = new SolrTransformVisitor();
                SolrExpressionVisitor visitor = new SolrExpressionVisitor(language);

                transformVisitor.Transform(this.expressionTree);
                visitor.Visit(transformVisitor.Tree);

                // A boost expression has to go in the main query to affect scoring, because filter
                // queries do not change scores. With no text it replaces "*:*"; otherwise it is
                // joined with OR, which widens the matches rather than narrowing them.
                if (visitor.HasBoostExpression)
                {
                    if (this.request.Query == "*:*")
                    {
                        this.request.Query = visitor.ToString();
                    }
                    else
                    {
                        this.request.Query += " OR " + visitor.ToString();
                    }
                }
                else
                {
                    // AddRefinementCriteria creates a new list, so if it runs after Build it drops
                    // the filter added here.
                    if (this.request.FilterQueries == null)
                    {
                        this.request.FilterQueries = new List<string>();
                    }

                    // Without boosting, the expression restricts the results as a filter query and
                    // the text query alone decides scoring.
                    this.request.FilterQueries.Add(visitor.ToString());
                }
            }

            this.request.UniqueId = this.settings.CoreId;
            // Returns the text expression and the filter expression combined. Either one may be
            // null when no text or no expression was given.
            expression = Expression.And(new[] { queryExpression, this.expressionTree });
            return this.request;
        }

        /// <summary>
        /// Initializes the request's query text
        /// </summary>
        /// <param name="queryText">
        /// The query text.
        /// </param>
        /// <returns>The request.</returns>
        public IQueryRequestBuilder<SolrRequest> AddQueryText(string queryText)
        {
            this.queryText = queryText;
            return this;
        }

        /// <summary>
        /// Creates the search query filter list.
        /// </summary>
        /// <param name="expression">
        /// Specifies the search criteria
        /// </param>
        /// <returns>The request.</returns>
        public IQueryRequestBuilder<SolrRequest> AddExpression(Expression expression)
        {
            this.expressionTree = expression;
            return this;
        }

        /// <summary>
        /// The add return properties.
        /// </summary>
        /// <param name="properties">
        /// The properties.
        /// </param>
        /// <returns>
        /// The <see cref="SolrRequest"/>.
        /// </returns>
        /// <exception cref="ArgumentNullException">If <paramref name="properties"/> is null.</exception>
        public IQueryRequestBuilder<SolrRequest> AddReturnProperties(HashSet<PropertyExpression> properties)
        {
            if (properties == null)
            {
                throw new System.ArgumentNullException("properties");
            }

            this.request.ReturnProperties = new List<string>();
            // The id field is added to the caller's set as well, so the call changes the argument.
            properties.Add(PropertyExpression.CreateStringProperty(this.settings.IdField));
            foreach (var property in properties)
            {
                if (property != null)
                {
                    // Asking for the highlighted summary turns on highlighting for the configured
                    // fields and is not sent as a stored field to return.
                    if (highlightProperty.Equals(property))
                    {
                        this.request.HighlightFields = this.settings.HighlightFields;
                    }
                    else
                    {
                        this.request.ReturnProperties.Add(property.Name);
                    }
                }
            }

            // Makes sure the id field is always returned, including when it was already in the set
            // and matched by equality rather than by name.
            if (!this.request.ReturnProperties.Contains(this.settings.IdField))
            {
                this.request.ReturnProperties.Add(this.settings.IdField);
            }

            return this;
        }

        /// <summary>
        /// The add order data.
        /// </summary>
        /// <param name="orderData">
        /// The order data.
        /// </param>
        /// <returns>
        /// The <see cref="SolrRequest"/>.
        /// </returns>
        public IQueryRequestBuilder<SolrRequest> AddOrderData(List<OrderData> orderData)
        {
            if (orderData != null)
            {
                this.request.SortOrder = new List<SortData>();
                foreach (var order in orderData)
                {
                    // The sort field name comes from the handler chain, not straight from the
                    // caller's property, so the chain decides the indexed form.
                    this.request.SortOrder.Add(new SortData { Field = this.PrepareSortProperty(order.Property).Name, IsAscending = order.Direction == OrderDirection.Ascending });
                }
            }

            return this;
        }

        /// <summary>
        /// Initializes the paging information.
        /// </summary>
        /// <param name="pagingInfo">
        /// Specifies the paging information.
        /// </param>
        /// <returns>The request.</returns>
        public IQueryRequestBuilder<SolrRequest> AddPagingInfo(PagingInfo pagingInfo)
        {
            // A page below 1 is treated as the first page, and the caller's PagingInfo is changed
            // too.
            if (pagingInfo.CurrentPage < 1)
            {
                pagingInfo.CurrentPage = 1;
            }

            this.request.PageSize = pagingInfo.RecordsPerPage;
            // Converts the 1-based page to a zero-based row offset: 20 per page on page 3 gives
            // StartRow 40.
            this.request.StartRow = pagingInfo.RecordsPerPage * (pagingInfo.CurrentPage - 1);
            return this;
        }

        /// <summary>
        /// Specifies the locale to use in the search.
        /// </summary>
        /// <param name="locale">
        /// The locale.
        /// </param>
        /// <returns>The request.</returns>
        public IQueryRequestBuilder<SolrRequest> AddLocale(Locale locale)
        {
            return this;
        }

        /// <summary>
        /// Scopes are not used by the Solr service; the core id of the settings bounds the search.
        /// </summary>
        /// <param name="scope">The scopes.</param>
        /// <returns>The request.</returns>
        public IQueryRequestBuilder<SolrRequest> AddScope(List<ScopeExpression> scope)
        {
            return this;
        }

        /// <summary>
        /// Specifies similarity search parameters.
        /// </summary>
        /// <param name="similarityCriteria">
        /// The similarity criteria.
        /// </param>
        /// <returns>The request.</returns>
        /// <exception cref="System.NotSupportedException">The method or operation is not supported.</exception>
        public IQueryRequestBuilder<SolrRequest> AddSimilarityCriteria(SimilaritySearchCriteria similarityCriteria)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Adds refinement criteria.
        /// </summary>
        /// <param name="refinementCriteria">
        /// The refinement criteria.
        /// </param>
        /// <returns>The request.</returns>
        public IQueryRequestBuilder<SolrRequest> AddRefinementCriteria(RefinementCriteria refinementCriteria)
        {
            if (refinementCriteria != null)
            {
                // Each call replaces the facet and filter lists, so filter queries set earlier,
                // including one added by Build, are lost.
                this.request.UniqueValueFacets = new List<string>();
                this.request.FilterQueries = new List<string>();
                this.request.FacetQueries = new List<string>();
                foreach (var item in refinementCriteria.Items)
                {
                    if (item.Specification != null)
                    {
                        // Text properties are always faceted by distinct value. Any thresholds are
                        // ignored.
                        if (item.Property is StringPropertyExpression || item.Property is StringMultiValuePropertyExpression)
                        {
                            this.request.UniqueValueFacets.Add(item.Property.Name);
                        }

                        if (item.Property is DatePropertyExpression || item.Property is DateMultiValuePropertyExpression)
                        {
                            // The specification is cast by the property's type; a mismatched
                            // specification throws InvalidCastException.
                            var specification = (DateRefinementSpecification)item.Specification;
                            // Without thresholds the property is faceted by distinct values. With
                            // them, each range becomes its own facet query.
                            if (specification.Thresholds == null || specification.Thresholds.Count == 0)
                            {
                                this.request.UniqueValueFacets.Add(item.Property.Name);
                            }
                            else
                            {
                                foreach (var value in specification.Thresholds)
                                {
                                    // Checks the range before it is formatted, so a reversed range
                                    // fails the whole request rather than giving an empty count.
                                    this.EnsureBounds(value);
                                    string filter = SolrFormatter.GetFilterQuery(specification.Property, value.LowerBound, value.UpperBound);
                                    this.request.FacetQueries.Add(filter);
                                }
                            }
                        }

                        if (item.Property is DecimalPropertyExpression || item.Property is DecimalMultiValuePropertyExpression)
                        {
                            var specification = (DecimalRefinementSpecification)item.Specification;
                            if (specification.Thresholds == null || specification.Thresholds.Count == 0)
                            {
                                this.request.UniqueValueFacets.Add(item.Property.Name);
                            }
                            else
                            {
                                foreach (var value in specification.Thresholds)
                                {
                                    this.EnsureBounds(value);
                                    string filter = SolrFormatter.GetFilterQuery(specification.Property, value.LowerBound, value.UpperBound);
                                    this.request.FacetQueries.Add(filter);
                                }
                            }
                        }

                        if (item.Property is IntegerPropertyExpression || item.Property is IntegerMultiValuePropertyExpression)
                        {
                            var specification = (IntegerRefinementSpecification)item.Specification;
                            if (specification.Thresholds == null || specification.Thresholds.Count == 0)
                            {
                                this.request.UniqueValueFacets.Add(item.Property.Name);
                            }
                            else
                            {
                                foreach (var value in specification.Thresholds)
                                {
                                    this.EnsureBounds(value);
                                    string filter = SolrFormatter.GetFilterQuery(specification.Property, value.LowerBound, value.UpperBound);
                                    this.request.FacetQueries.Add(filter);
                                }
                            }
                        }
                    }

                    // Refinements the user already picked are added as raw filter text, even when
                    // the item has no specification.
                    if (item.Refinements != null)
                    {
                        foreach (var refinement in item.Refinements)
                        {
                            this.request.FilterQueries.Add(refinement.Data);
                        }
                    }
                }
            }

            return this;
        }
        #endregion
        #endregion
        #region Methods
        /// <summary>
        /// The ensure bounds.
        /// </summary>
        /// <param name="bounds">The bounds.</param>
        private void EnsureBounds(BoundedValue<DateTime> bounds)
        {
            // Equal bounds pass, so a range that holds a single value is allowed.
            if (bounds.UpperBound < bounds.LowerBound)
            {
                throw new SearchException(string.Format("Invalid refinement threshold: upper bound value ({0}) cannot be less than the lower bound value ({1})", bounds.UpperBound, bounds.LowerBound));
            }
        }
        
        /// <summary>
        /// The ensure bounds.
        /// </summary>
        /// <param name="bounds">The bounds.</param>
        private void EnsureBounds(BoundedValue<double> bounds)
        {
            if (bounds.UpperBound < bounds.LowerBound)
            {
                throw new SearchException(string.Format("Invalid refinement threshold: upper bound value ({0}) cannot be less than the lower bound value ({1})", bounds.UpperBound, bounds.LowerBound));
            }
        }

        /// <summary>
        /// The ensure bounds.
        /// </summary>
        /// <param name="bounds">The bounds.</param>
        private void EnsureBounds(BoundedValue<long> bounds)
        {
            if (bounds.UpperBound < bounds.LowerBound)
            {
                throw new SearchException(string.Format("Invalid refinement threshold: upper bound value ({0}) cannot be less than the lower bound value ({1})", bounds.UpperBound, bounds.LowerBound));
            }
        }

        private PropertyExpression PrepareSortProperty(PropertyExpression property)
        {
            // The core handler runs first and passes what it does not handle to the smart form
            // handler.
            var coreHandler = new CoreSortPropertyHandler();
            coreHandler.SetSuccessor(new SmartFormSortPropertyHandler());
            var sort = coreHandler.Handle(property);
            
            return sort;
        }
        #endregion
    }
}
