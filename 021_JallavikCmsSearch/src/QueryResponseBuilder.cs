using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel.Syndication;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Acts as a DTO to create a standardize search engine response
    /// </summary>
    /// <typeparam name="T">The Type of data used by the provider to query the associated search engine</typeparam>
    internal interface IQueryResponseBuilder<T>
    {
        /// <summary>
        /// Produces the final response after the Add calls. The order of the Add calls is up to the
        /// implementation.
        /// </summary>
        SearchResponseData Build();
        IQueryResponseBuilder<T> AddSpellingSuggestions(string original, string suggestion);
        IQueryResponseBuilder<T> AddElapsedTime(int milliseconds);
        /// <summary>
        /// totalRecords comes with the paging info so the response can report paging against the
        /// full match count.
        /// </summary>
        IQueryResponseBuilder<T> AddPagingInfo(PagingInfo pagingInfo, int totalRecords);
        IQueryResponseBuilder<T> AddReleventResults(T resultSet);
        IQueryResponseBuilder<T> AddSuggestedResults();
        IQueryResponseBuilder<T> AddQueryTerms(List<string> terms);
        /// <summary>
        /// This overload gets terms from an Expression tree, not from a word list, for queries
        /// given as objects.
        /// </summary>
        IQueryResponseBuilder<T> AddQueryTerms(Expression expression);  // Used to add terms to a QueryResponse when the user is querying an Object
    }

    /// <summary>
    /// Acts as a DTO to create a standardize search engine response.
    /// This builder is for results coming from a Refined Query Response
    /// </summary>
    /// <typeparam name="T">The Type of data used by the provider to query the associated search engine</typeparam>
    /// <typeparam name="R">The Type of data returned by a refine query</typeparam>
    internal interface IRefinedQueryResponseBuilder<T, R> : IQueryResponseBuilder<T>
    {
        /// <summary>
        /// Adds the refinement data of type R on top of the normal result handling from the base
        /// interface.
        /// </summary>
        IRefinedQueryResponseBuilder<T, R> AddRefinementResults(R resultSet);
    }
}
