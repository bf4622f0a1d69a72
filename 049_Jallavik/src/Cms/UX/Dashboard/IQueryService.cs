using System.Collections.Generic;
using Jallavik.Cms.UX.Dashboard.Models;

namespace Jallavik.Cms.UX.Dashboard
{
    /// <summary>
    /// Runs a dashboard query and then tells the paging state and the filters of that query.
    /// </summary>
    public interface IQueryService
    {
        /// <summary>
        /// Gives the requested page of results, and sets the properties below for this query.
        /// </summary>
        IEnumerable<QueryResult> Query(Query query);

        IEnumerable<string> FieldNames { get; }

        int PageNumber { get; }

        int PageSize { get; }

        int TotalPages { get; }

        int TotalRecords { get; }

        IEnumerable<FilterPair> Filters { get; }

        IEnumerable<Filter> ActiveFilters { get; }
    }
}
