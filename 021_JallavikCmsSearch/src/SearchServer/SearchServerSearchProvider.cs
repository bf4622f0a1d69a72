/*
 * Runs keyword and advanced searches against the search server. Each Search first validates the
 * criteria, then copies every part of the criteria into a request builder, builds and sends the
 * request with the criteria's permission, and feeds the response into a
 * SearchServerQueryResponseBuilder that produces SearchResponseData. The keyword path takes its
 * settings from the Settings property and gets its query terms from Build. The advanced path
 * fetches settings from ObjectFactory and gathers terms from both the response and the expression
 * tree.
 */
namespace Jallavik.Cms.Search.SearchServer
{
    using System.Collections.Generic;
    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.MSCommon;
    using Jallavik.Cms.Search.SearchServer.Validation;
    using Jallavik.Cms.Search.Validation;

    internal class SearchServerSearchProvider : MSSearchProvider
    {
        public override Jallavik.Cms.Search.SearchResponseData Search(Jallavik.Cms.Search.KeywordSearchCriteria criteria)
        {
            // Validation runs before any request is built.
            this.Validate(criteria);

            var keywordQueryBuilder = new SearchServerKeywordQueryRequestBuilder(Settings);
            // Stemming and implicit AND are copied onto the builder before the query parts are
            // added.
            keywordQueryBuilder.EnableStemming = criteria.EnableStemming;
            keywordQueryBuilder.ImplicitAnd = criteria.ImplicitAnd;
            keywordQueryBuilder.AddQueryText(criteria.QueryText);
            keywordQueryBuilder.AddExpression(criteria.ExpressionTree);
            keywordQueryBuilder.AddLocale(criteria.Locale);
            keywordQueryBuilder.AddOrderData(criteria.OrderBy);
            keywordQueryBuilder.AddPagingInfo(criteria.PagingInfo);
            keywordQueryBuilder.AddReturnProperties(criteria.ReturnProperties);
            keywordQueryBuilder.AddScope(criteria.Scope);

            Expression queryTerms;
            // Besides the request, Build returns through queryTerms the expression the terms are
            // taken from, which is later handed to the response builder.
            var request = keywordQueryBuilder.Build(criteria.Locale.ID, out queryTerms);

            var response = KeywordQuery(request, criteria.Permission);

            var builder = new SearchServerQueryResponseBuilder(SuggestedResultsManager);
            builder.AddElapsedTime(response.ElapsedTime);
            builder.AddPagingInfo(criteria.PagingInfo, response.TotalRows);
            builder.AddReleventResults(response.RelevantResults);
            // The original query text goes in with the server's spelling suggestion; the advanced
            // path passes null because it has no free text.
            builder.AddSpellingSuggestions(criteria.QueryText, response.SpellingSuggestion);
            builder.AddQueryTerms(queryTerms);
            // Suggested results are added only when the criteria ask for them.
            if (criteria.IncludeSuggestedResults)
            {
                builder.AddSuggestedResults();
            }

            return builder.Build();
        }

        public override Jallavik.Cms.Search.SearchResponseData Search(Jallavik.Cms.Search.AdvancedSearchCriteria criteria)
        {
            Validate(criteria);
            var fullTextQueryBuilder = new SearchServerFullTextQueryRequestBuilder(Jallavik.Cms.ObjectFactory.GetSearchSettings());
            fullTextQueryBuilder.AddExpression(criteria.ExpressionTree);
            fullTextQueryBuilder.AddLocale(criteria.Locale);
            fullTextQueryBuilder.AddOrderData(criteria.OrderBy);
            fullTextQueryBuilder.AddPagingInfo(criteria.PagingInfo);
            fullTextQueryBuilder.AddReturnProperties(criteria.ReturnProperties);
            fullTextQueryBuilder.AddScope(criteria.Scope);

            var request = fullTextQueryBuilder.Build(criteria.Locale.ID);

            var response = FullTextQuery(request, criteria.Permission);

            var builder = new SearchServerQueryResponseBuilder(SuggestedResultsManager);
            builder.AddElapsedTime(response.ElapsedTime);
            builder.AddPagingInfo(criteria.PagingInfo, response.TotalRows);
            builder.AddReleventResults(response.RelevantResults);
            builder.AddSpellingSuggestions(null, response.SpellingSuggestion);
            // The server-reported terms are copied into a list and added first, then the terms
            // from the expression tree are added.
            builder.AddQueryTerms(new List<string>(response.Terms));
            builder.AddQueryTerms(criteria.ExpressionTree);
            if (criteria.IncludeSuggestedResults)
            {
                builder.AddSuggestedResults();
            }

            return builder.Build();
        }

        #region Helper methods

        /// <summary>
        /// Shared by both Search overloads: four rules, each built from the same criteria, are
        /// registered and then run by one Validate call.
        /// </summary>
        private void Validate(SearchCriteria criteria)
        {
            var validator = new CriteriaValidator();
            validator.AddRule(new QueryablePropertyValidationRule(criteria));
            validator.AddRule(new SortablePropertyValidationRule(criteria));
            validator.AddRule(new SimilaritySearchValidationRule(criteria));
            validator.AddRule(new RefinementsValidationRule(criteria));
            validator.Validate();
        }

        #endregion
    }
}
