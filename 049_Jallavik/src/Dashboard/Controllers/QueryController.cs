/*
 * Answers dashboard query requests by running the query through IQueryService and wrapping the
 * results with paging data and ready-made links. Get calls Query first, then BuildQueryResponse
 * reads the paging, field and filter values the service exposes after that call. Each link is
 * built from the "DashboardQueryApi" route path plus the request's filters, which are encoded as
 * indexed query-string pairs.
 */
using System.Collections.Generic;
using System.Linq;
using System.Web.Http;
using Jallavik.Cms.UX.Dashboard;
using Jallavik.Cms.UX.Dashboard.Web.Utility;

namespace Jallavik.Dashboard.Controllers
{
    public class QueryController : ApiController
    {
        private readonly IQueryService queryService;
        private string routePath;

        public QueryController(IQueryService queryService)
        {
            this.queryService = queryService;
        }

        public string RoutePath
        {
            // The route path is looked up once per controller instance and cached; setting it
            // beforehand skips the lookup.
            get { return routePath ?? (routePath = ApiLinkBuilder.GetRoutePath(Url, "DashboardQueryApi")); }
            set { routePath = value; }
        }

        public QueryResponse Get([FromUri] Query query)
        {
            // The service's Query call is an argument, so it runs before BuildQueryResponse reads
            // the service's paging properties.
            return BuildQueryResponse(query, queryService.Query(query));
        }

        private QueryResponse BuildQueryResponse(Query searchQuery, IEnumerable<QueryResult> queryResult)
        {
            var queryFilterString = GetAllFilters(searchQuery);
            // A service reporting zero pages is treated as one page, so the last-page link and
            // AtLastPage never point at page 0.
            var totalPages = queryService.TotalPages < 1 ? 1 : queryService.TotalPages;
            var response = new QueryResponse()
            {
                FieldNames = queryService.FieldNames,
                OrderByFieldName = searchQuery.OrderBy,
                OrderAscending = searchQuery.OrderAscending ?? false,
                PageNumber = queryService.PageNumber,
                PageSize = queryService.PageSize,
                TotalPages = totalPages,
                AtLastPage = queryService.PageNumber >= totalPages,
                TotalRecords = queryService.TotalRecords,
                Filters = queryService.Filters,
                ActiveFilters = queryService.ActiveFilters,
                QueryResults = queryResult
            };

            var currentPageNumber = queryService.PageNumber;
            // One Query object is reused and its PageNumber changed before each link is built, so
            // each link's other fields match the request.
            var links = new Query
            {
                OrderAscending = searchQuery.OrderAscending,
                OrderBy = searchQuery.OrderBy,
                PageNumber = queryService.PageNumber,
                PageSize = queryService.PageSize,
                Text = searchQuery.Text,
                Filters = searchQuery.Filters
            };

            // Worked example: page 3 of 5 gives previous 2, next 4, first 1 and last 5; on page 1
            // previous stays 1, and on page 5 next stays 5.
            links.PageNumber = currentPageNumber > 1 ? currentPageNumber - 1 : 1;
            response.PreviousPageLink = BuildQueryLink(links, queryFilterString);

            links.PageNumber = currentPageNumber < totalPages ? currentPageNumber + 1 : currentPageNumber;
            response.NextPageLink = BuildQueryLink(links, queryFilterString);

            links.PageNumber = 1;
            response.FirstPageLink = BuildQueryLink(links, queryFilterString);

            links.PageNumber = totalPages;
            response.LastPageLink = BuildQueryLink(links, queryFilterString);

            return response;
        }

        private string BuildQueryLink(Query query, string queryFilters)
        {
            var nvc = new Dictionary<string, object>
            {
                { "text", query.Text},
                {"orderBy", query.OrderBy},
                {"orderAscending", query.OrderAscending},
                {"pageNumber", query.PageNumber},
                {"pageSize", query.PageSize}
            };


            var builder = new ApiLinkBuilder(RoutePath, "query");
            // The filter string is built once per response and appended to each link, because the
            // dictionary holds only scalar parameters.
            return builder.BuildApiLink(nvc) + queryFilters;
        }

        /// <summary>
        /// Turns the filters into indexed query-string pairs, such as
        /// "&amp;query[filters][0][FilterName]=a&amp;query[filters][0][FilterValue]=b". An empty
        /// string is returned when there are no filters. The names and values are URL-encoded.
        /// </summary>
        private string GetAllFilters(Query query)
        {
            var allFilters = string.Empty;
            if (query.Filters != null && query.Filters.Any())
            {
                // The index counts up from 0 for each filter, so two filters produce [0] and [1]
                // groups, each with its own FilterName and FilterValue pair.
                var index = 0;
                foreach (var filter in query.Filters)
                {
                    allFilters += string.Format("&query[filters][{0}][FilterName]={1}&query[filters][{0}][FilterValue]={2}",
                        index++, System.Net.WebUtility.UrlEncode(filter.FilterName), System.Net.WebUtility.UrlEncode(filter.FilterValue));
                }
            }

            return allFilters;
        }
    }
}
