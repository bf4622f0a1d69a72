/*
 * Builds a keyword query request for the Search Server query service by combining free query text,
 * an expression tree and scopes into one query string. The Add methods store text, tree and scopes
 * in fields, while return properties, sort orders, paging and locale are written straight onto the
 * single request object. Build parses the query text through synonym expansion, the query parser
 * and translator and two keyword transform passes, transforms the expression tree on its own,
 * renders each with SearchServerKeywordExpressionVisitor and joins the non-empty parts and the
 * scope clause with AND. Similarity and refinement criteria throw NotSupportedException.
 */
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies.QueryService;
using Jallavik.Cms.Search.Query;
using Jallavik.Cms.Search.SearchServer.Expressions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Jallavik.Cms.Search.SearchServer
{
    internal class SearchServerKeywordQueryRequestBuilder : IQueryRequestBuilder<KeywordQueryRequest>
    {
        private SearchServerSettingsData settings;
        private string queryText;
        private Expression expressionTree;
        private List<ScopeExpression> scopes;
        /// <summary>
        /// One request object per builder; every Build returns the same instance and overwrites its
        /// QueryText.
        /// </summary>
        private KeywordQueryRequest request;
        private HashSet<PropertyExpression> returnProperties;
        private SharePointScopeResolver scopeResolver;

        public SearchServerKeywordQueryRequestBuilder(ISearchSettings searchSettingsManager)
        {
            if (searchSettingsManager == null)
            {
                throw new ArgumentNullException("searchSettingsManager");
            }

            this.settings = SearchServerSettingsData.Create(searchSettingsManager.GetItem());
            this.request = new KeywordQueryRequest();

            // These setters write through to the request, so the defaults are on it before any Add
            // call.
            this.ImplicitAnd = true;
            this.EnableStemming = true;
            this.IncludeSpecialTermResults = true;
            this.returnProperties = new HashSet<PropertyExpression>();
            this.scopes = new List<ScopeExpression>();

            this.scopeResolver = new SharePointScopeResolver(this.settings);
        }

        /// <summary>
        /// Reads and writes the request flag directly; because Build returns the same object,
        /// setting it after Build still changes the returned request.
        /// </summary>
        public bool EnableStemming
        {
            get
            {
                return this.request.EnableStemming;
            }

            set
            {
                this.request.EnableStemming = value;
            }
        }

        /// <summary>
        /// Build also passes this value to the parser, translator, KeywordTransformVisitor and
        /// query-text renderer, so set it before calling Build.
        /// </summary>
        public bool ImplicitAnd
        {
            get
            {
                return this.request.ImplicitAnd;
            }

            set
            {
                this.request.ImplicitAnd = value;
            }
        }

        public bool IncludeSpecialTermResults { get; set; }

        public KeywordQueryRequest Build(int language)
        {
            Expression expression;

            return this.Build(language, out expression);
        }

        public KeywordQueryRequest Build(int language, out Expression expression)
        {
            Expression queryTextTree = null;

            // Phase 1:  convert the queryText into an expression tree, if it is specified
            if (!string.IsNullOrWhiteSpace(this.queryText))
            {
                // Synonym expansion runs on the token stream before parsing, so a matched word
                // reaches the parser as a parenthesised OR group of its set's terms.
                ITokenizer tokenizer = new SynonymTokenizer(new QueryTokenizer(), language);
                IParser parser = new QueryParser(this.ImplicitAnd);
                IEnumerable<Token> tokenList = tokenizer.Tokenize(this.queryText);
                ParseTree parseTree = parser.Parse(tokenList);
                var translator = new QueryTranslator(this.ImplicitAnd);

                Expression eTree = ((ITranslator)translator).Translate(parseTree);

                // do keyword transform on either the generated or provided tree
                SearchServerKeywordTransformVisitor keywordvisitor = new SearchServerKeywordTransformVisitor(language);
                keywordvisitor.Transform(eTree);
                queryTextTree = keywordvisitor.Tree;

                // This second pass runs on the query-text tree only; the expression tree gets just
                // the Search Server keyword transform.
                KeywordTransformVisitor swv = new KeywordTransformVisitor(this.ImplicitAnd);
                queryTextTree = swv.Transform(queryTextTree);
            }

            Expression transformedExpression = null;
            if (this.expressionTree != null)
            {
                // Phase 2:  apply keyword transformations on the expression tree
                SearchServerKeywordTransformVisitor visitor = new SearchServerKeywordTransformVisitor(language);
                visitor.Transform(this.expressionTree);
                transformedExpression = visitor.Tree;
            }

            // Phase 3:  convert the queryText expression tree into a string that the query service understands.
            string requestQueryText = string.Empty;
            // Only visit the query text tree if we were provided with one or generated one from the query text.
            if (queryTextTree != null)
            {
                // Query text is rendered with explicit precedence set; the expression tree below uses the
                // visitor defaults.
                var expressionVisitor = new SearchServerKeywordExpressionVisitor(explicitPrecedence: true, implicitAnd: this.ImplicitAnd);
                queryTextTree.Accept(expressionVisitor);

                requestQueryText = expressionVisitor.ToString();
            }

            if (transformedExpression != null)
            {
                // Default visitor settings apply here, unlike the query-text rendering above.
                var expressionVisitor = new SearchServerKeywordExpressionVisitor();
                transformedExpression.Accept(expressionVisitor);
                // Example: query text rendering to A, an expression rendering to B and scopes X
                // and Y give A AND B AND (ContentSource:"X" OR ContentSource:"Y"); an empty part
                // is skipped without leaving a dangling AND.
                requestQueryText += requestQueryText == string.Empty ? string.Empty : " AND ";
                requestQueryText += expressionVisitor.ToString();
            }

            // Null or empty scopes add no scope clause.
            if (this.scopes != null && this.scopes.Count > 0)
            {
                var scopeQuery = this.BuildScopeQuery(this.scopes);

                requestQueryText += requestQueryText == string.Empty ? string.Empty : " AND ";
                requestQueryText += scopeQuery;
            }

            // With no text, no tree and no scopes the request gets an empty query string.
            this.request.QueryText = requestQueryText;

            // Phase 4: return the combined tree.
            expression = queryTextTree;
            if (transformedExpression != null)
            {
                // The out tree holds only the query-text and expression parts joined by And; the
                // scope clause exists only in the string. It stays null when neither part was
                // built.
                expression = expression == null ? transformedExpression : expression.And(transformedExpression);
            }

            return this.request;
        }

        #region IQueryRequestBuilder Members

        public IQueryRequestBuilder<KeywordQueryRequest> AddQueryText(string queryText)
        {
            // Stored unparsed; Build ignores null, empty or whitespace text.
            this.queryText = queryText;

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddExpression(Expression expression)
        {
            this.expressionTree = expression;

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddScope(List<ScopeExpression> scopes)
        {
            this.scopes = scopes;

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddReturnProperties(HashSet<PropertyExpression> properties)
        {
            if (properties == null)
            {
                throw new ArgumentNullException("properties");
            }

            // Only the names are kept, written straight onto the request; a later call replaces
            // the whole array.
            this.request.ReturnProperties = properties.Select(p => p.Name).ToArray();

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddOrderData(List<OrderData> orderData)
        {
            // A null orderData still writes an empty SortOrders array, replacing any earlier sort.
            var sortOrders = new List<SortOrder>();
            if (orderData != null)
            {
                var rankId = default(string);
                // Only the first rank entry is looked at; later rank entries are ignored.
                var rankOrderData = orderData.FirstOrDefault(oData => oData.Property is RankPropertyExpression);
                
                if (rankOrderData != null)
                {
                    var rankProperty = rankOrderData.Property as RankPropertyExpression;
                    if (rankProperty != null)
                        rankId = rankProperty.RankID;
                }

                // if no rank id has been set, interate over the orderData and add it to sortOrders
                if (string.IsNullOrWhiteSpace(rankId))
                {
                    // Entries map one to one; any direction other than Ascending becomes
                    // Descending.
                    sortOrders = orderData.ConvertAll(o => new SortOrder
                    {
                        PropertyName = o.Property.Name,
                        Direction = o.Direction == OrderDirection.Ascending
                            ? SortDirection.Ascending
                            : SortDirection.Descending,
                    });
                }
                else // there are sorting properties and a rankId for custom rank
                {
                    // With a rank ID, custom ranking takes over: every other order entry is
                    // dropped and the rank property is sorted descending whatever direction it was
                    // given. Example: [Title ascending, rank property with RankID r1 ascending]
                    // gives CustomRankContext ID r1 and a single descending sort on the rank
                    // property's name.
                    this.request.CustomRankContext = new RankContext
                    {
                        ID = rankId
                    };

                    // add the first sortable property (there should only be one) as a sort order
                    sortOrders.Add(new SortOrder
                    {
                        PropertyName = rankOrderData.Property.Name,
                        Direction = SortDirection.Descending
                    });
                }
            }

            this.request.SortOrders = sortOrders.ToArray();            
            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddPagingInfo(Jallavik.Cms.PagingInfo pagingInfo)
        {
            // A new PagingInfo replaces any earlier one; pagingInfo must not be null.
            this.request.PagingInfo = new Proxies.QueryService.PagingInfo();
            this.request.PagingInfo.StartRow = pagingInfo.StartRow;
            this.request.PagingInfo.RecordsPerPage = pagingInfo.RecordsPerPage;

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddLocale(Locale locale)
        {
            // A null locale leaves the request's existing locale untouched, unlike the full-text
            // builder, which falls back to Locale.Default.
            if (locale != null)
            {
                this.request.Locale = locale.ID;
            }

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddSimilarityCriteria(SimilaritySearchCriteria similarityCriteria)
        {
            throw new NotSupportedException("SimilaritySearchCriteria is not supported for Search Server 2010 keyword queries.");
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddRefinementCriteria(RefinementCriteria refinementCriteria)
        {
            throw new NotSupportedException("RefinementSearchCriteria is not supported for Search Server 2010 keyword queries.");
        }

        #endregion

        /// <summary>
        /// Produces one parenthesised OR group with one ContentSource clause per scope, each name
        /// passed through the scope resolver.
        /// </summary>
        private string BuildScopeQuery(List<ScopeExpression> scopeExpressions)
        {
            StringBuilder query = new StringBuilder();

            query.Append("(");
            foreach (var scope in scopes)
            {
                // Length is 1 right after the opening parenthesis, so the first clause gets no OR
                // and every later one does. Example: scopes X and Y give (ContentSource:"X" OR
                // ContentSource:"Y").
                if (query.Length > 1)
                {
                    query.Append(" OR ");
                }

                // A scope with a blank value resolves to null, which String.Format renders as
                // empty, giving ContentSource:"".
                var scopeName = this.scopeResolver.Resolve(scope);
                query.Append(String.Format("ContentSource:\"{0}\"", scopeName));
            }

            query.Append(")");

            return query.ToString();
        }
    }
}
