using System;
using System.Collections.Generic;
using Jallavik.Cms.Search.MSCommon;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Acts as a DTO to format a query for service consumption
    /// </summary>
    /// <typeparam name="T">The Type of data used by the provider to query the associated search engine</typeparam>
    internal interface IQueryRequestBuilder<T>
    {
        /// <summary>
        /// Whether to retrieve results that are an exact match or include suggested matches 
        /// based on common spelling errors or the use of stemming. 
        /// Setting this to Include will increase the number of matches in any given result set.
        /// </summary>
        bool EnableStemming { get; set; }

        /// <summary>
        /// Controls how the search engine should treat special characters, 
        /// including whitespace, within the search object. Special characters as defined for the term extraction algorithmn.
        /// </summary>
        bool ImplicitAnd { get; set; }

        /// <summary>
        /// Indicate whether a query should include results when special terms are pulled out as part of the query.
        /// </summary>
        bool IncludeSpecialTermResults { get; set; }

        /// <summary>
        /// Gets the search query.
        /// </summary>
        T Build(int language);
        /// <summary>
        /// The same as Build(int), but it also returns the Expression the request was built from.
        /// </summary>
        T Build(int language, out Expression expression);

        /// <summary>
        /// Adds the query text.
        /// </summary>
        /// <param name="queryText">The query text.</param>
        /// <returns>The query as an object of type T</returns>
        IQueryRequestBuilder<T> AddQueryText(string queryText);
        /// <summary>
        /// Each Add method returns the builder so calls can be chained before Build.
        /// </summary>
        IQueryRequestBuilder<T> AddExpression(Expression expression);
        IQueryRequestBuilder<T> AddScope(List<ScopeExpression> scope);
        IQueryRequestBuilder<T> AddReturnProperties(HashSet<PropertyExpression> properties);
        IQueryRequestBuilder<T> AddOrderData(List<OrderData> orderData);
        IQueryRequestBuilder<T> AddPagingInfo(PagingInfo pagingInfo);
        IQueryRequestBuilder<T> AddLocale(Locale locale);
        IQueryRequestBuilder<T> AddSimilarityCriteria(SimilaritySearchCriteria similarityCriteria);
        /// <summary>
        /// Refinement criteria ask the engine for refinement data as well as results. The refined
        /// response builder reads that data back.
        /// </summary>
        IQueryRequestBuilder<T> AddRefinementCriteria(RefinementCriteria refinementCriteria);
    }
}
