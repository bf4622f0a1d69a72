using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Search.Proxies.QueryService;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.SS2010;
using Jallavik.Cms.Search.MSCommon;

namespace Jallavik.Cms.Search.SS2010
{
    using Jallavik.Cms.Search.Validation;
    using Jallavik.Cms.Search.SS2010.Validation;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// SS2010 Search provider implementation
    /// </summary>
    internal class SS2010SearchProvider : MSSearchProvider
    {
        /// <summary>
        /// Keyword search
        /// </summary>
        /// <param name="criteria">KeywordSearchCriteria</param>
        /// <returns>Search results</returns>
        public override SearchResponseData Search(KeywordSearchCriteria criteria)
        {
            // Validation runs first and throws on bad criteria before any request is built or
            // sent.
            Validate(criteria);

            Expression expression;
            IQueryRequestBuilder<KeywordQueryRequest> builder = new SS2010KeywordQueryRequestBuilder(this.Settings);
            builder.EnableStemming = criteria.EnableStemming;
            builder.ImplicitAnd = criteria.ImplicitAnd;
            builder.AddQueryText(criteria.QueryText);
            builder.AddExpression(criteria.ExpressionTree);
            builder.AddLocale(criteria.Locale);
            builder.AddOrderData(criteria.OrderBy);
            builder.AddPagingInfo(criteria.PagingInfo);
            builder.AddReturnProperties(criteria.ReturnProperties);
            builder.AddScope(criteria.Scope);

            // The builder hands back the expression it actually used through the out parameter,
            // and query terms are taken from that expression rather than from the raw criteria.
            KeywordQueryRequest request = builder.Build(criteria.Locale.ID, out expression);
            KeywordQueryResponse response = this.KeywordQuery(request, criteria.Permission);

            SS2010QueryResponseBuilder responseBuilder = new SS2010QueryResponseBuilder(MSSearchProvider.SuggestedResultsManager);
            responseBuilder.AddElapsedTime(response.ElapsedTime);
            // The server's total row count is passed in so the paging data can report the full
            // result size and not just this page.
            responseBuilder.AddPagingInfo(criteria.PagingInfo, response.TotalRows);
            responseBuilder.AddReleventResults(response.RelevantResults);
            // The original query text goes along so the spelling suggestion can be matched against
            // what the user typed.
            responseBuilder.AddSpellingSuggestions(criteria.QueryText, response.SpellingSuggestion);
            responseBuilder.AddQueryTerms(expression);

            if (criteria.IncludeSuggestedResults)
            {
                responseBuilder.AddSuggestedResults();
            }


            return responseBuilder.Build();
        }

        /// <summary>
        /// Advanced search
        /// </summary>
        /// <param name="criteria">AdvancedSearchCriteria</param>
        /// <returns>Search results</returns>
        /// <remarks>
        /// In SS2010, the advanced search is implemented as a full text search. The goal is to get the filterExpression
        /// for the full text query.
        /// 
        /// queryText - AdvancedSearchCriteria.QueryText
        /// filterExpression - ?
        /// 
        /// To accomplish this, we begin by converting the expression tree into a SS2010FullTextQueryRequest.
        /// Specifically, we convert the following expresions types in the tree:
        /// 
        ///     EqualsExpression to AdvancedFilterClause 
        ///     NotEqualsExpression to AdvancedFilterClause with 'negative' set to true
        ///     LessThanExpression to AdvancedFilterClause with 'option' set to Less
        ///     GreaterThanExpression to AdvancedFilterClause with 'option' set to Greater 
        ///     LessThanOrEqualsExpression to AdvancedFilterClause with 'option' set to LessThanOrEquals
        ///     GreaterThanOrEqulasExpresion to AdvancedFilterClause with 'option' set to GreaterThanOrEquals
        /// 
        ///     ContainsExpression to KeywordClause when 'Forms' is set to Exact (this excludes inflection and synonyms forms)
        ///     
        /// </remarks>
        public override SearchResponseData Search(AdvancedSearchCriteria criteria)
        {
            // The same rule set is checked as for keyword search: queryable, sortable, similarity
            // and refinements.
            Validate(criteria);

            // build the SS2010 query request from the expression and other data
            IQueryRequestBuilder<QueryPacket> builder = new SS2010FullTextQueryRequestBuilder(ObjectFactory.GetSearchSettings()); 
            builder.AddExpression(criteria.ExpressionTree);
            builder.AddLocale(criteria.Locale);
            builder.AddOrderData(criteria.OrderBy);
            builder.AddPagingInfo(criteria.PagingInfo);
            builder.AddReturnProperties(criteria.ReturnProperties);
            builder.AddScope(criteria.Scope);

            // This overload of Build has no out expression, so query terms come from the server's
            // term list and the original tree instead.
            QueryPacket request = builder.Build(criteria.Locale.ID);
            FullTextQueryResponse response = this.FullTextQuery(request, criteria.Permission);

            // build the response
            SS2010QueryResponseBuilder responseBuilder = new SS2010QueryResponseBuilder(MSSearchProvider.SuggestedResultsManager);
            responseBuilder.AddElapsedTime(response.ElapsedTime);
            responseBuilder.AddPagingInfo(criteria.PagingInfo, response.TotalRows);
            responseBuilder.AddReleventResults(response.RelevantResults);
            // Full-text searches have no free query text, so null is passed for spelling
            // suggestions.
            responseBuilder.AddSpellingSuggestions(null, response.SpellingSuggestion);
            // Terms are gathered from two sources, the server response and the criteria tree;
            // AddQueryTerms is called twice and the order follows that.
            responseBuilder.AddQueryTerms(new List<string>(response.Terms));
            responseBuilder.AddQueryTerms(criteria.ExpressionTree);

            if (criteria.IncludeSuggestedResults)
            {
                responseBuilder.AddSuggestedResults();
            }


            return responseBuilder.Build();
        }

        /// <summary>
        /// The rules are built from the criteria and checked together; the validator decides how
        /// failures are reported.
        /// </summary>
        private void Validate(SearchCriteria criteria)
        {
            CriteriaValidator validator = new CriteriaValidator();
            validator.AddRule(new QueryablePropertyValidationRule(criteria));
            validator.AddRule(new SortablePropertyValidationRule(criteria));
            validator.AddRule(new SimilaritySearchValidationRule(criteria));
            validator.AddRule(new RefinementsValidationRule(criteria));
            validator.Validate();
        }
    }
}
