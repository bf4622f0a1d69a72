/*
 * Assembles a keyword query request for the search service in fluent steps. The Add methods either
 * keep inputs on fields (query text, expression, scopes, return properties) or write straight into
 * one shared request object (sorting, paging, locale, similarity, refiners). Build parses the free
 * text into an expression tree, joins it with any added expression, passes the result through a
 * backend transform and FS2010ExpressionVisitor to get query text, appends scope filters and fills
 * the remaining request fields. Build returns that same request instance every time, so later Add
 * or Build calls change what earlier callers received.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies.QueryService;

namespace Jallavik.Cms.Search.FS2010
{
    internal class FS2010FqlQueryRequestBuilder : IQueryRequestBuilder<KeywordQueryRequest>
    {
        #region Members

        /// <summary>
        /// One request object is created per builder and mutated by every Add and Build call.
        /// </summary>
        private KeywordQueryRequest request;
        private SearchServerSettingsData settings;
        private string queryText;
        private Expression expressionTree;
        private List<ScopeExpression> scopes;
        /// <summary>
        /// Collects return properties across AddReturnProperties and AddSimilarityCriteria calls;
        /// duplicates collapse as set members.
        /// </summary>
        private HashSet<PropertyExpression> returnProperties;

        #endregion

        #region Constructor(s)

        public FS2010FqlQueryRequestBuilder(ISearchSettings searchSettingsManager)
        {
            if (null == searchSettingsManager)
            {
                throw new ArgumentNullException("searchSettingsManager");
            }

            // Settings are read once here, so later changes to the settings source don't affect
            // this builder.
            this.settings = SearchServerSettingsData.Create(searchSettingsManager.GetItem());
            this.request = new KeywordQueryRequest();
            this.returnProperties = new HashSet<PropertyExpression>();
            this.scopes = new List<ScopeExpression>();
            // On by default, which makes Build wrap the tokenizer in a SynonymTokenizer.
            this.IncludeSpecialTermResults = true;
        }

        #endregion

        #region Implementation of IQueryRequestBuilder

        #region Options

        public bool EnableStemming
        {
            get { return this.request.EnableStemming; }
            set { this.request.EnableStemming = value; }
        }

        public bool ImplicitAnd
        {
            // Also passed to the parser, translator and keyword transform in Build, so it shapes
            // both parsing and the request flag.
            get { return this.request.ImplicitAnd; }
            set { this.request.ImplicitAnd = value; }
        }

        public bool IncludeSpecialTermResults { get; set; }

        #endregion

        public KeywordQueryRequest Build(int language)
        {
            Expression expression;
            // Discards the combined expression tree that the other overload outputs.
            return this.Build(language, out expression);
        }

        public KeywordQueryRequest Build(int language, out Expression expression)
        {
            Expression tree = null;
            // Null, empty or whitespace-only text skips parsing and leaves tree null.
            if (!string.IsNullOrWhiteSpace(this.queryText))
            {
                Query.ITokenizer tokenizer;
                if (this.IncludeSpecialTermResults)
                {
                    tokenizer = new SynonymTokenizer(new Query.QueryTokenizer(), language);
                }
                else
                {
                    tokenizer = new Query.QueryTokenizer();
                }
                Query.IParser parser = new Query.QueryParser(this.ImplicitAnd);
                var translator = new Query.QueryTranslator(this.ImplicitAnd);

                // Text goes through tokenizing, parsing, translating and the keyword transform in
                // that order, each stage consuming the previous one's output.
                var tokens = tokenizer.Tokenize(this.queryText);
                var parseTree = parser.Parse(tokens);
                tree = translator.Translate(parseTree);

                var transformVisitor = new KeywordTransformVisitor(this.ImplicitAnd);
                tree = transformVisitor.Transform(tree);
            }

            if (null != this.expressionTree)
            {
                if (null == tree)
                {
                    tree = this.expressionTree;
                }
                else
                {
                    // Both parts are joined with the Expression & operator, the free-text tree on
                    // the left.
                    tree &= this.expressionTree;
                }
            }

            string fqlQueryText = null;

            // With no tree, fqlQueryText stays null; if scopes exist the scope filter alone then
            // forms the query.
            if (null != tree)
            {
                FS2010TransformVisitor transformVisitor = new FS2010TransformVisitor(language);
                FS2010ExpressionVisitor exp = new FS2010ExpressionVisitor();

                // The transformed tree is read from the Tree property afterwards rather than from
                // a return value, so Transform must run first.
                transformVisitor.Transform(tree);
                transformVisitor.Tree.Accept(exp);

                fqlQueryText = exp.ToString();
            }

            if (null != scopes && scopes.Count > 0)
            {
                // Each scope becomes contentsource:"name"; a default scope uses the content source
                // name from settings.
                string scopeQuery = string.Join(",", this.scopes.ConvertAll(s => string.Format("contentsource:\"{0}\"", s is DefaultScopeExpression ? this.settings.ContentSourceName : s.Value)));
                if (this.scopes.Count == 1)
                {
                    // A single scope is ANDed directly: query q with scope web gives and(q,
                    // contentsource:"web"); with no query text the scope filter alone is the
                    // query.
                    fqlQueryText = null == fqlQueryText ? scopeQuery : string.Format("and({0}, {1})", fqlQueryText, scopeQuery);
                }
                else
                {
                    // Several scopes are ORed first: scopes a and b with no query give
                    // or(contentsource:"a",contentsource:"b").
                    fqlQueryText = null == fqlQueryText ? string.Format("or({0})", scopeQuery) : string.Format("and({0}, or({1}))", fqlQueryText, scopeQuery);
                }
            }
            this.request.QueryText = fqlQueryText;
            // Only property names are sent, in the set's enumeration order.
            this.request.ReturnProperties = this.returnProperties.Select(p => p.Name).ToArray();
            // The out value is the combined tree before the backend transform, or null when there
            // was neither query text nor expression.
            expression = tree;

            this.request.Service = new QueryServiceInfo()
            {
                ApplicationName = this.settings.QueryServiceName
            };

            return this.request;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddQueryText(string queryText)
        {
            // This call, AddExpression and AddScope each replace the earlier value rather than
            // merging with it.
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
            // The list is kept by reference, and null is accepted; Build then skips scope
            // handling.
            this.scopes = scopes;
            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddReturnProperties(HashSet<PropertyExpression> properties)
        {
            if (null == properties)
            {
                throw new ArgumentNullException("properties");
            }

            foreach (PropertyExpression property in properties)
            {
                this.returnProperties.Add(property);
            }

            // charset is always requested so the response builder can repair summaries from
            // windows-1252 sources.
            this.returnProperties.Add(FS2010Property.CharSet);
            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddOrderData(List<OrderData> orderData)
        {
            var sortOrders = new List<SortOrder>();
            if (null != orderData)
            {
                string rankId = null;
                // A rank property anywhere in the list takes over: if its RankID is non-blank,
                // every other order item is dropped.
                var rankOrderDataItem = orderData.FirstOrDefault(oData => oData.Property is RankPropertyExpression);
                if (null != rankOrderDataItem)
                {
                    var rankProperty = rankOrderDataItem.Property as RankPropertyExpression;
                    if (null != rankProperty)
                    {
                        rankId = rankProperty.RankID;
                    }
                }

                if (string.IsNullOrWhiteSpace(rankId))
                {
                    // Without a usable rank ID each item maps one-to-one, so [Title ascending,
                    // Date descending] gives two sort orders in that order.
                    sortOrders = orderData.ConvertAll(o => new SortOrder() { PropertyName = o.Property.Name, Direction = (o.Direction == OrderDirection.Ascending) ? SortDirection.Ascending : SortDirection.Descending });
                }
                else
                {
                    this.request.CustomRankContext = new RankContext() { ID = rankId };
                    // Rank ordering is always descending on the rank ID, with the custom rank
                    // context naming the same ID.
                    sortOrders.Add(new SortOrder() { PropertyName = rankId, Direction = SortDirection.Descending });
                }
            }

            // A null list still assigns an empty array, clearing any earlier sort orders.
            this.request.SortOrders = sortOrders.ToArray();

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddPagingInfo(PagingInfo pagingInfo)
        {
            // Copies the paging fields into the service's own PagingInfo type, which is a separate
            // type from the caller's.
            this.request.PagingInfo = new Cms.Search.Proxies.QueryService.PagingInfo();
            this.request.PagingInfo.StartRow = pagingInfo.StartRow;
            this.request.PagingInfo.RecordsPerPage = pagingInfo.RecordsPerPage;
            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddLocale(Locale locale)
        {
            if (null != locale)
            {
                // A null locale leaves any earlier locale on the request unchanged.
                this.request.Locale = locale.ID;
            }
            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddSimilarityCriteria(SimilaritySearchCriteria similarityCriteria)
        {
            if (null != similarityCriteria && similarityCriteria.IsEnabled)
            {
                // Requests the document vector so the response builder can attach similarity data
                // to each result.
                this.returnProperties.Add(FS2010Property.DocumentVector);

                // Stays None when no vector is supplied or the query type matches none of the
                // cases below.
                this.request.SimilarType = SimilarityType.None;
                if (null != similarityCriteria.SimilarityVector)
                {
                    this.request.SimilarTo = similarityCriteria.SimilarityVector.Data;
                    switch (similarityCriteria.QueryType)
                    {
                        case SimilarityQueryType.VectorOnly:
                            this.request.SimilarType = SimilarityType.VectorOnly;
                            break;
                        case SimilarityQueryType.VectorAndQuery:
                            this.request.SimilarType = SimilarityType.VectorWithQuery;
                            break;
                        case SimilarityQueryType.QueryOnly:
                            this.request.SimilarType = SimilarityType.QueryOnly;
                            break;
                    }
                }
            }

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddRefinementCriteria(RefinementCriteria refinementCriteria)
        {
            if (null != refinementCriteria)
            {
                // Disabled criteria or a null item list set the refiners to null; a null criteria
                // object leaves the request as it was.
                if (refinementCriteria.IsEnabled && refinementCriteria.Items != null)
                {
                    this.request.EnableQueryRefinements = true;
                    // Each refinement info may map to several refiners; SelectMany flattens them
                    // into one array in item order.
                    var refiners = refinementCriteria.Items.SelectMany(refinementInfo => RefinementQueryHelper.MapRefinementInfoToEWQueryRefinement(refinementInfo), (refinementInfo, refinement) => refinement);

                    this.request.QueryRefiners = refiners.ToArray();
                }
                else
                {
                    this.request.QueryRefiners = null;
                }
            }
            return this;
        }

        #endregion
    }
}
