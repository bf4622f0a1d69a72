using System.Collections.Generic;
using Jallavik.Cms.UX.Dashboard.Models;

namespace Jallavik.Cms.UX.Dashboard
{
    /// <summary>
    /// A page of query results with the paging state, the filters on offer, and the links to the
    /// previous, next, first and last pages.
    /// </summary>
    public class QueryResponse
    {
        public IEnumerable<string> FieldNames { get; set; }

        public string OrderByFieldName { get; set; }

        public bool OrderAscending { get; set; }

        public int PageNumber { get; set; }

        public int PageSize { get; set; }

        public int TotalPages { get; set; }

        public bool AtLastPage { get; set; }

        public int TotalRecords { get; set; }

        public IEnumerable<FilterPair> Filters { get; set; }

        public IEnumerable<Filter> ActiveFilters { get; set; }

        public IEnumerable<QueryResult> QueryResults { get; set; }

        public string PreviousPageLink { get; set; }

        public string NextPageLink { get; set; }

        public string FirstPageLink { get; set; }

        public string LastPageLink { get; set; }
    }
}
