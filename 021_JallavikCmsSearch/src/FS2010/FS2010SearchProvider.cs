/*
 * Serves keyword and advanced searches against the FS2010 back end by turning search criteria into
 * a KeywordQueryRequest and the service's KeywordQueryResponse back into SearchResponseData.
 * Advanced searches are copied into keyword criteria and go through the same keyword path. That
 * path validates the criteria, feeds each criteria part to FS2010FqlQueryRequestBuilder, runs the
 * request through the inherited KeywordQuery under the caller's permission, and then assembles the
 * result with FS2010QueryResponseBuilder. The expression tree produced while building the request
 * is passed on so that the response can report the query terms.
 */
namespace Jallavik.Cms.Search.FS2010
{
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.MSCommon;
    using Jallavik.Cms.Search.Proxies.QueryService;
    using Jallavik.Cms.Search.Validation;

    internal class FS2010SearchProvider : MSSearchProvider
    {
        public override SearchResponseData Search(KeywordSearchCriteria criteria)
        {
            // Validation comes first, so the queryable and sortable property rules see the
            // criteria before any request is built or sent.
            this.Validate(criteria);

            IQueryRequestBuilder<KeywordQueryRequest> builder = new FS2010FqlQueryRequestBuilder(this.Settings);
            builder.EnableStemming = criteria.EnableStemming;
            builder.ImplicitAnd = criteria.ImplicitAnd;
            builder.AddQueryText(criteria.QueryText);
            builder.AddExpression(criteria.ExpressionTree);
            builder.AddOrderData(criteria.OrderBy);
            builder.AddPagingInfo(criteria.PagingInfo);
            builder.AddScope(criteria.Scope);
            builder.AddReturnProperties(criteria.ReturnProperties);
            builder.AddRefinementCriteria(criteria.Refinement);
            builder.AddSimilarityCriteria(criteria.Similarity);
            builder.AddLocale(criteria.Locale);
            Expression tree;
            // Build takes the locale ID, so criteria.Locale must be set. It also returns through
            // tree the expression it built, which AddQueryTerms reads below.
            KeywordQueryRequest request = builder.Build(criteria.Locale.ID, out tree);

            KeywordQueryResponse response = this.KeywordQuery(request, criteria.Permission);

            var qrb = new FS2010QueryResponseBuilder(MSSearchProvider.SuggestedResultsManager);
            qrb.AddElapsedTime(response.ElapsedTime);
            // Paging data is combined with the TotalRows that the service reported for this query.
            qrb.AddPagingInfo(criteria.PagingInfo, response.TotalRows);
            qrb.AddReleventResults(response.RelevantResults);
            qrb.AddSpellingSuggestions(criteria.QueryText, response.SpellingSuggestion);
            qrb.AddRefinementResults(response.Facets);
            qrb.AddQueryTerms(tree);

            if (criteria.IncludeSuggestedResults)
            {
                qrb.AddSuggestedResults();
            }

            return qrb.Build();
        }

        public override SearchResponseData Search(AdvancedSearchCriteria criteria)
        {
            // Only the fields set below are copied. QueryText, ImplicitAnd and Similarity keep
            // whatever a new KeywordSearchCriteria holds.
            KeywordSearchCriteria keywordSearchCriteria = new KeywordSearchCriteria();
            keywordSearchCriteria.EnableStemming = criteria.EnableStemming;
            keywordSearchCriteria.ExpressionTree = criteria.ExpressionTree;
            keywordSearchCriteria.IncludeSuggestedResults = criteria.IncludeSuggestedResults;
            keywordSearchCriteria.Locale = criteria.Locale;
            keywordSearchCriteria.OrderBy = criteria.OrderBy;
            keywordSearchCriteria.PagingInfo = criteria.PagingInfo;
            keywordSearchCriteria.Permission = criteria.Permission;
            keywordSearchCriteria.Refinement = criteria.Refinement;
            keywordSearchCriteria.ReturnProperties = criteria.ReturnProperties;
            keywordSearchCriteria.Scope = criteria.Scope;
            keywordSearchCriteria.Locale = criteria.Locale;

            return this.Search(keywordSearchCriteria);
        }

        private void Validate(SearchCriteria criteria)
        {
            CriteriaValidator validator = new CriteriaValidator();
            validator.AddRule(new QueryablePropertyValidationRule(criteria));
            validator.AddRule(new SortablePropertyValidationRule(criteria));
            validator.Validate();
        }
    }
}
