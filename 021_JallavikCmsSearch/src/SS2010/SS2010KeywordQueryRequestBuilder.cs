/*
 * Builds a Search Server 2010 KeywordQueryRequest whose QueryText joins up to three parts with
 * AND: free text parsed and transformed for the language, a structured filter expression rendered
 * by the keyword visitor, and an OR group of resolved scope names. The Add methods write return
 * properties, sort orders, paging and locale straight into the request. Query text, filter and
 * scopes are kept in fields until Build combines them. The request object is created once and
 * reused, so repeated Build calls overwrite QueryText on the same instance. Similarity and
 * refinement criteria are rejected with NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies.QueryService;
using Jallavik.Cms.Search.Query;

namespace Jallavik.Cms.Search.SS2010
{
    internal class SS2010KeywordQueryRequestBuilder : IQueryRequestBuilder<KeywordQueryRequest>
    {
        private SearchServerSettingsData settings;
        private string queryText;
        private Expression expressionTree;
        private List<ScopeExpression> scopes;
        private KeywordQueryRequest request;
        private HashSet<PropertyExpression> returnProperties;
        /// <summary>
        /// Turns scope expressions into the names used in scope:"..." clauses; it maps the default
        /// scope to the configured content source name and hashes names longer than 60 characters.
        /// </summary>
        private SharePointScopeResolver scopeResolver;

        public SS2010KeywordQueryRequestBuilder(ISearchSettings searchSettingsManager)
        {
            if (searchSettingsManager == null)
            {
                throw new ArgumentNullException("searchSettingsManager");
            }

            this.settings = SearchServerSettingsData.Create(searchSettingsManager.GetItem());

            // The request must exist before the property setters below run, because ImplicitAnd
            // and EnableStemming read and write straight through to it.
            this.request = new KeywordQueryRequest();
            this.ImplicitAnd = true;
            this.EnableStemming = true;
            this.IncludeSpecialTermResults = true;
            this.returnProperties = new HashSet<PropertyExpression>();

            this.scopes = new List<ScopeExpression>();

            this.scopeResolver = new SharePointScopeResolver(this.settings);
        }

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
            Expression e;
            return this.Build(language, out e);
        }

        public KeywordQueryRequest Build(int language, out Expression expression)
        {
            Expression queryTree = null;
            Expression filterTree = null;

            // Blank or whitespace-only text skips parsing entirely and leaves queryTree null, so
            // only the filter and the scopes reach the query.
            if (!string.IsNullOrWhiteSpace(this.queryText))
            {
                // Text is tokenized with synonyms for the language, parsed and translated into an
                // expression tree that honours ImplicitAnd, given the SS2010 keyword rewrite, and
                // finally passed through a generic keyword post-transform.
                var tokenizer = new SynonymTokenizer(new QueryTokenizer(), language);
                var parser = new QueryParser(this.ImplicitAnd);
                var translator = new QueryTranslator(this.ImplicitAnd);

                var tokens = tokenizer.Tokenize(this.queryText);
                ParseTree tree = parser.Parse(tokens);
                Expression preTransformTree = translator.Translate(tree);
                var transformer = new SS2010KeywordTransformVisitor(language);

                transformer.Transform(preTransformTree);

                queryTree = transformer.Tree;

                var queryPostTransformer = new KeywordTransformVisitor(this.ImplicitAnd);
                queryTree = queryPostTransformer.Transform(queryTree);
            }

            // The filter gets only the SS2010 rewrite. That visitor is built with the one-argument
            // constructor, so no scopes are folded into the tree; scopes are appended as text
            // further down instead.
            if (this.expressionTree != null)
            {
                var visitor = new SS2010KeywordTransformVisitor(language);
                visitor.Transform(this.expressionTree);

                filterTree = visitor.Tree;
            }

            string sqlquery = string.Empty;

            if (queryTree != null)
            {
                // The text part and the filter part are rendered by differently configured
                // visitors: the text one receives a true flag and the ImplicitAnd setting, while
                // the filter one uses the defaults.
                var queryVisitor = new SS2010KeywordExpressionVisitor(true, this.ImplicitAnd);
                queryTree.Accept(queryVisitor);

                sqlquery = queryVisitor.ToString();
            }

            if (filterTree != null)
            {
                var filterVisitor = new SS2010KeywordExpressionVisitor();
                filterTree.Accept(filterVisitor);

                if (sqlquery != string.Empty)
                {
                    sqlquery += " AND ";
                }

                sqlquery += filterVisitor.ToString();
            }

            // Example: text part T, filter part F and scopes a and b give T AND F AND (scope:"a"
            // OR scope:"b"). With no text and no filter the result is just the scope group, and
            // with nothing at all QueryText is an empty string.
            if (this.scopes != null && this.scopes.Count > 0)
            {
                string scopeText = this.BuildScopeQuery(this.scopes);

                if (sqlquery != string.Empty)
                {
                    sqlquery += " AND ";
                }

                sqlquery += scopeText;
            }

            this.request.QueryText = sqlquery;

            // The expression handed back joins only the text and filter trees with And. Scopes
            // appear in the query text but not in this expression, and it is null when neither
            // tree exists.
            expression = queryTree;

            if (filterTree != null)
            {
                expression = expression == null ? filterTree : expression.And(filterTree);
            }

            return this.request;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddQueryText(string queryText)
        {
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

            // Only property names are sent; the set is projected into a new array on the request.
            this.request.ReturnProperties = properties.Select(p => p.Name).ToArray();
            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddOrderData(List<OrderData> orderData)
        {
            List<SortOrder> sortOrders = new List<SortOrder>();

            if (orderData != null)
            {
                string rankId = null;

                // Only the first rank property in the list is considered.
                OrderData oDataRank = orderData.FirstOrDefault(oData => oData.Property is RankPropertyExpression);

                if (oDataRank != null)
                {
                    RankPropertyExpression rankExp = oDataRank.Property as RankPropertyExpression;
                    if (rankExp != null)
                    {
                        rankId = rankExp.RankID;
                    }
                }

                // Without a usable rank ID, which includes a rank property whose RankID is blank,
                // each entry maps one to one to a sort order with the same name and direction. A
                // null list skips this block and leaves SortOrders as an empty array.
                if (string.IsNullOrWhiteSpace(rankId))
                {
                    sortOrders = orderData.ConvertAll<SortOrder>(
                        o => new SortOrder()
                        {
                            PropertyName = o.Property.Name,
                            Direction = o.Direction == OrderDirection.Ascending ? Proxies.QueryService.SortDirection.Ascending : Proxies.QueryService.SortDirection.Descending
                        });
                }
                else
                {
                    // A non-blank RankID switches the request to that custom rank, and the sort
                    // list is reduced to the rank property alone, always descending. Other entries
                    // and the rank entry's own direction are dropped. Example: [Title ascending,
                    // rank with ID r] yields a CustomRankContext with ID r and a single descending
                    // sort on the rank property's name.
                    this.request.CustomRankContext = new RankContext()
                    {
                        ID = rankId
                    };

                    sortOrders.Add(new SortOrder()
                    {
                        PropertyName = oDataRank.Property.Name,
                        Direction = Proxies.QueryService.SortDirection.Descending
                    });
                }
            }

            this.request.SortOrders = sortOrders.ToArray();
            return this;
        }

        /// <summary>
        /// pagingInfo must not be null; its values are copied unchanged into a new proxy
        /// PagingInfo.
        /// </summary>
        public IQueryRequestBuilder<KeywordQueryRequest> AddPagingInfo(Jallavik.Cms.PagingInfo pagingInfo)
        {
            this.request.PagingInfo = new Proxies.QueryService.PagingInfo();
            this.request.PagingInfo.StartRow = pagingInfo.StartRow;
            this.request.PagingInfo.RecordsPerPage = pagingInfo.RecordsPerPage;

            return this;
        }

        public IQueryRequestBuilder<KeywordQueryRequest> AddLocale(Locale locale)
        {
            // A null locale leaves any locale already set on the request unchanged.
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

        /// <summary>
        /// Produces a parenthesised OR list, with each name passed through the scope resolver; for
        /// example, scopes a and b give (scope:"a" OR scope:"b").
        /// </summary>
        private string BuildScopeQuery(List<ScopeExpression> scopeExpressions)
        {
            var scopeQuery = new StringBuilder();

            scopeQuery.Append("(");

            foreach (ScopeExpression scope in this.scopes)
            {
                // The buffer already holds the opening parenthesis, so a length above one means an
                // earlier clause exists and this one needs the OR separator.
                if (scopeQuery.Length > 1)
                {
                    scopeQuery.Append(" OR ");
                }

                scopeQuery.Append(string.Format("scope:\"{0}\"", this.scopeResolver.Resolve(scope)));
            }

            scopeQuery.Append(")");

            return scopeQuery.ToString();
        }
    }
}
