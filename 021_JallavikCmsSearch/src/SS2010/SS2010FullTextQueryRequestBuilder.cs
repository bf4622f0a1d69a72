/*
 * Builds a Search Server 2010 full-text query packet. Callers set the filter expression, scopes,
 * return properties, ordering, paging and locale through the fluent Add methods. Build then
 * rewrites the filter with the scopes for the language, wraps it in a SELECT with those properties
 * and that ordering, and renders it to SQL text of type MSSQLFT. The QueryPacket is created once
 * in the constructor, and every Add call and Build write into that same instance, so each Build
 * returns the same object. Query text, stemming, implicit AND, similarity and refinement are
 * rejected with NotSupportedException.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.MSCommon;
using Jallavik.Cms.Search.SS2010;
using Jallavik.Cms.Search.SS2010.Expressions;

namespace Jallavik.Cms.Search.SS2010
{
    internal class SS2010FullTextQueryRequestBuilder : IQueryRequestBuilder<QueryPacket>
    {
        private SearchServerSettingsData settings;
        private Expression expressionTree;
        private List<ScopeExpression> scopes;
        private HashSet<PropertyExpression> returnProperties;
        private QueryPacket request;
        /// <summary>
        /// Stays null until AddOrderData is called; Build fills it with a rank-descending default
        /// when it is null or empty.
        /// </summary>
        private List<OrderData> orderData;

        public SS2010FullTextQueryRequestBuilder(ISearchSettings searchSettingsManager)
        {
            if (searchSettingsManager == null)
            {
                throw new ArgumentNullException("searchSettings");
            }

            this.scopes = new List<ScopeExpression>();
            this.returnProperties = new HashSet<PropertyExpression>();
            this.settings = SearchServerSettingsData.Create(searchSettingsManager.GetItem());

            // The packet and its nested Query, Context and QueryText objects are created up front
            // so that AddPagingInfo, AddLocale and Build can assign into them directly.
            // Special-term results, implicit AND and stemming are fixed on here in the packet
            // itself, separately from the builder's properties.
            this.request = new QueryPacket()
            {
                Query = new MSCommon.Query()
                {
                    IncludeSpecialTermResults = true,
                    ImplicitAndBehavior = true,
                    EnableStemming = true,
                    Context = new QueryPacketContext()
                    {
                        QueryText = new QueryText()
                    }
                }
            };
        }

        public bool IncludeSpecialTermResults { get; set; }

        /// <summary>
        /// Both accessors throw, so code that configures builders through the interface must not
        /// touch this property on the full-text builder; ImplicitAnd below behaves the same way.
        /// </summary>
        public bool EnableStemming
        {
            get
            {
                throw new NotSupportedException("Stemming is not available for full text queries in Search Server 2010.");
            }
            set
            {
                throw new NotSupportedException("Stemming is not available for full text queries in Search Server 2010.");
            }
        }

        public bool ImplicitAnd
        {
            get
            {
                throw new NotSupportedException("Implicit And is not available for full text queries in Search Server 2010.");
            }
            set
            {
                throw new NotSupportedException("Implicit And is not available for full text queries in Search Server 2010.");
            }
        }

        public QueryPacket Build(int language)
        {
            Expression expression;
            return this.Build(language, out expression);
        }

        public QueryPacket Build(int language, out Expression expression)
        {
            // Scopes and language go to the full-text transform visitor, and its rewritten copy of
            // the filter is read back from Tree.
            SS2010FullTextTransformVisitor visitor = new SS2010FullTextTransformVisitor(this.scopes, language);
            visitor.Transform(this.expressionTree);

            Expression queryTree = visitor.Tree;

            // The default is written into the field, so a later Build on the same builder still
            // orders by rank descending even though AddOrderData was never called.
            if (this.orderData == null || this.orderData.Count == 0)
            {
                this.orderData = new List<OrderData>()
                {
                    new OrderData(SearchContentProperty.Rank, OrderDirection.Descending)        
                };
            }

            // Example: return properties {Title}, a filter tree and the rank default give a select
            // of Title, with the rewritten filter as its where clause and rank descending as its
            // ordering. The expression visitor below renders this into the packet's query text.
            SelectExpression select = SelectExpression.Select(this.returnProperties)
                .From()
                .Where(queryTree)
                .OrderBy(this.orderData);

            SS2010ExpressionVisitor builder = new SS2010ExpressionVisitor();
            builder.Visit(select);

            this.request.Query.Context.QueryText.Type = "MSSQLFT";
            this.request.Query.Context.QueryText.Content = builder.ToString();
            
            // The caller receives the whole select expression, not just the filter.
            expression = select;

            return this.request;
        }

        public IQueryRequestBuilder<QueryPacket> AddQueryText(string queryText)
        {
            throw new NotSupportedException("Query text is not supported for full text queries in Search Server 2010.");
        }

        public IQueryRequestBuilder<QueryPacket> AddExpression(Expression expression)
        {
            this.expressionTree = expression;
            return this;
        }

        public IQueryRequestBuilder<QueryPacket> AddScope(List<ScopeExpression> scopes)
        {
            this.scopes = scopes;
            return this;
        }

        public IQueryRequestBuilder<QueryPacket> AddReturnProperties(HashSet<PropertyExpression> properties)
        {
            if (properties == null)
            {
                throw new ArgumentNullException("properties");
            }

            this.returnProperties = properties;
            return this;
        }

        public IQueryRequestBuilder<QueryPacket> AddOrderData(List<OrderData> orderData)
        {
            this.orderData = orderData;
            return this;
        }

        /// <summary>
        /// pagingInfo must not be null, because its members are read directly; StartRow and
        /// RecordsPerPage are copied unchanged into a fresh range object.
        /// </summary>
        public IQueryRequestBuilder<QueryPacket> AddPagingInfo(Jallavik.Cms.PagingInfo pagingInfo)
        {
            this.request.Query.Range = new QueryPacketRange();
            this.request.Query.Range.StartAt = pagingInfo.StartRow;
            this.request.Query.Range.Count = pagingInfo.RecordsPerPage;
            return this;
        }

        /// <summary>
        /// A null locale falls back to Locale.Default, so Language is always set to a numeric ID
        /// rendered as a string.
        /// </summary>
        public IQueryRequestBuilder<QueryPacket> AddLocale(Locale locale)
        {
            this.request.Query.Context.QueryText.Language = (locale ?? Locale.Default).ID.ToString();
            return this;
        }

        public IQueryRequestBuilder<QueryPacket> AddSimilarityCriteria(SimilaritySearchCriteria similarityCriteria)
        {
            throw new NotSupportedException("SimilaritySearchCriteria is not supported for Search Server 2010 keyword queries.");
        }

        public IQueryRequestBuilder<QueryPacket> AddRefinementCriteria(RefinementCriteria refinementCriteria)
        {
            throw new NotSupportedException("RefinementSearchCriteria is not supported for Search Server 2010 keyword queries.");
        }
    }
}
