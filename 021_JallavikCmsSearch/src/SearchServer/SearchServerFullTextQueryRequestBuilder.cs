/*
 * Assembles a full-text query packet for the Search Server query service from state collected
 * through chained Add calls. The Add methods only store the expression tree, scopes, return
 * properties and ordering, or write paging and locale straight into the packet; nothing is
 * rendered until Build runs. Build runs the full-text transform visitor over the stored tree with
 * the scopes and language, wraps the result in a select statement with the return properties and
 * ordering, and renders that statement to text with SearchServerExpressionVisitor. Query text,
 * similarity and refinement criteria, and the stemming and implicit-AND switches throw
 * NotSupportedException.
 */
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.MSCommon;
using Jallavik.Cms.Search.SearchServer.Expressions;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Search.SearchServer
{
    internal class SearchServerFullTextQueryRequestBuilder : IQueryRequestBuilder<QueryPacket>
    {
        private SearchServerSettingsData settings;
        private Expression expressionTree;
        private List<ScopeExpression> scopes;
        private HashSet<PropertyExpression> returnProperties;
        /// <summary>
        /// One packet is created per builder and every Build call returns it, so paging, locale and
        /// query text written by earlier calls stay on it; use a new builder for an independent
        /// request.
        /// </summary>
        private QueryPacket request;
        /// <summary>
        /// Null until AddOrderData is called; Build replaces a null or empty list with a
        /// rank-descending default and keeps that default in this field.
        /// </summary>
        private List<OrderData> orderData;

        public SearchServerFullTextQueryRequestBuilder(ISearchSettings searchSettingsManager)
        {
            if (searchSettingsManager == null)
            {
                throw new ArgumentNullException("searchSettings");
            }

            this.scopes = new List<ScopeExpression>();
            this.returnProperties = new HashSet<PropertyExpression>();
            this.settings = SearchServerSettingsData.Create(searchSettingsManager.GetItem());
            // Special-term results, implicit AND and stemming are switched on directly on the
            // packet here; the EnableStemming and ImplicitAnd properties below cannot change them.
            this.request = new QueryPacket()
            {
                Query = new MSCommon.Query()
                {
                    IncludeSpecialTermResults = true,
                    ImplicitAndBehavior = true,
                    EnableStemming = true,
                    Context = new QueryPacketContext()
                    {
                        QueryText = new QueryText(),
                    },
                },
            };
        }

        #region Properties

        public bool IncludeSpecialTermResults { get; set; }

        /// <summary>
        /// Both the getter and the setter throw, so callers working through IQueryRequestBuilder
        /// must not touch this switch on the full-text builder.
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

        #endregion

        /// <summary>
        /// Same as the overload below, with the built select expression discarded.
        /// </summary>
        public QueryPacket Build(int language)
        {
            Expression expression;

            return this.Build(language, out expression);
        }

        public QueryPacket Build(int language, out Expression expression)
        {
            // Scopes are handed to the transform visitor together with the language; unlike the
            // keyword builder, no separate scope clause is appended to the text afterwards.
            var parsedVisitor = new SearchServerFullTextTransformVisitor(this.scopes, language);
            parsedVisitor.Transform(this.expressionTree);

            Expression eTree = parsedVisitor.Tree;

            // Example: with no AddOrderData call, orderData becomes [Rank descending], so results
            // come back best match first; the list stays in the field and is reused by later Build
            // calls.
            if (this.orderData == null || this.orderData.Count == 0)
            {
                this.orderData = new List<OrderData>() { new OrderData(SearchContentProperty.Rank, OrderDirection.Descending) };
            }

            // Selects the return properties, filtered by the transformed tree and sorted by
            // orderData; From() is called with no argument.
            SelectExpression tree = SelectExpression.Select(this.returnProperties)
                                                                .From()
                                                                .Where(eTree)
                                                                .OrderBy(this.orderData);

            var expressionVisitor = new SearchServerExpressionVisitor();
            expressionVisitor.Visit(tree);

            // MSSQLFT marks the content as full-text SQL text; the content is the select statement
            // rendered by the visitor and overwrites whatever an earlier Build wrote.
            this.request.Query.Context.QueryText.Type = "MSSQLFT";
            this.request.Query.Context.QueryText.Content = expressionVisitor.ToString();
            // The out value is the whole select tree, not only its where part.
            expression = tree;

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
            // Stored as given, including null, and passed to the transform visitor unchanged by
            // Build.
            this.scopes = scopes;

            return this;
        }

        public IQueryRequestBuilder<QueryPacket> AddReturnProperties(HashSet<PropertyExpression> properties)
        {
            // A null set is rejected so Build always has a set to select; an empty set is
            // accepted.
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

        public IQueryRequestBuilder<QueryPacket> AddPagingInfo(Jallavik.Cms.PagingInfo pagingInfo)
        {
            // A new range replaces any earlier one; pagingInfo must not be null, since its fields
            // are read without a check.
            this.request.Query.Range = new QueryPacketRange();
            this.request.Query.Range.StartAt = pagingInfo.StartRow;
            this.request.Query.Range.Count = pagingInfo.RecordsPerPage;

            return this;
        }

        public IQueryRequestBuilder<QueryPacket> AddLocale(Locale locale)
        {
            // A null locale falls back to Locale.Default, so this call always sets a language ID
            // on the query text.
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
