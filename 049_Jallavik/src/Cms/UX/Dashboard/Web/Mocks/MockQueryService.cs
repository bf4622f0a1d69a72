/*
 * Implements IQueryService by paging the fixed sample results from MockQueryResults and reporting
 * fixed filter groups. Query accepts either plain text or a Query object. It defaults and clamps
 * the paging values, stores them on the properties along with the sort settings and a freshly
 * built filter set, then returns one page. The properties therefore describe only the most recent
 * call, so read TotalPages or Filters after calling Query.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Jallavik.Cms.UX.Dashboard.Models;

namespace Jallavik.Cms.UX.Dashboard.Web.Mocks
{
    [ExcludeFromCodeCoverageAttribute()]
    public class MockQueryService : IQueryService
    {
        /// <summary>
        /// Wraps the text in a Query and delegates, so both overloads share one paging path. The
        /// text itself does not change which results come back.
        /// </summary>
        public IEnumerable<QueryResult> Query(string queryText)
        {
            var query = new Query
            {
                Text = queryText
            };
            return Query(query);
        }

        public IEnumerable<string> FieldNames{get; private set;}
        public string OrderByFieldName{ get; set;}
        public bool OrderAscending{ get; set;}
        public int PageNumber{ get; set;}
        public int PageSize{ get; set;}
        public int TotalPages{ get; set;}
        public int TotalRecords{ get; set;}
        public IEnumerable<FilterPair> Filters{ get; set;}
        public IEnumerable<Filter> ActiveFilters { get; set; }

        public IEnumerable<QueryResult> Query(Query query)
        {
            // Missing values fall back to page 1 and size 10, and any value below 1 is raised to
            // 1. This keeps a page size of 0 from causing a division by zero below, and a page
            // number of 0 or less from producing a negative Skip.
            PageNumber = (query.PageNumber ?? 1);
            PageNumber = PageNumber < 1 ? 1 : PageNumber;
            PageSize = (query.PageSize ?? 10);
            PageSize = PageSize < 1 ? 1 : PageSize;
            // The sort settings are only recorded on the service; the returned page keeps the list
            // order from MockQueryResults.
            OrderAscending = (query.OrderAscending ?? true);
            OrderByFieldName = query.OrderBy ?? "rank";
            Filters = MakeFilters();
            var results = MockQueryResults.GetQueryResults();
            // Worked example: 13 entries at size 10 give Ceiling(1.3) = 2 pages, and at size 5,
            // Ceiling(2.6) = 3. The double cast prevents integer division from truncating 13 / 10
            // to 1.
            TotalPages = (int)Math.Ceiling((double)results.Count() / PageSize);
            // Page 2 at size 10 skips 10 entries and takes the last 3. A page beyond TotalPages
            // skips everything and yields an empty list rather than an error.
            var pagedResults = results.Skip((PageNumber - 1) * PageSize).Take(this.PageSize);
            return pagedResults.ToList();
        }

        /// <summary>
        /// Builds a flat language group with three values and a taxonomy group with two parents.
        /// Parent counts equal the sum of their children: A is 7 + 7 = 14, and B is 5 + 7 + 10 =
        /// 22.
        /// </summary>
        private IEnumerable<FilterPair> MakeFilters()
        {
            var answer = new List<FilterPair>();
            var filters = new List<Filter>();

            var filter = new Filter
            {
                Type = "language",
                Title = "1033",
                Value = "1033",
                Count = 25
            };
            filters.Add(filter);
            filter = new Filter
            {
                Type = "language",
                Title = "1034",
                Value = "1034",
                Count = 14
            };
            filters.Add(filter);
            filter = new Filter
            {
                Type = "language",
                Title = "1035",
                Value = "1035",
                Count = 4
            };
            filters.Add(filter);
            answer.Add(new FilterPair { FilterType = "language", Items = filters});

            // A new list is assigned instead of clearing the old one, because the language
            // FilterPair still references the previous list, and clearing it would empty that
            // group.
            filters = new List<Filter>();
            filter = new Filter
            {
                Type = "taxonomy",
                Title = "child A1",
                Value = @"\node A\child A1",
                Count = 7
            };
            // The grandchild is attached through child A1's Items, giving a third level, and its
            // count of 2 falls within A1's 7.
            var sub_filter = new Filter
            {
                Type = "taxonomy",
                Title = "child A1",
                Value = @"\node A\child A1\grandchild A1a",
                Count = 2
            };
            var subs = new List<Filter>();
            subs.Add(sub_filter);
            filter.Items = subs;
            filters.Add(filter);
            filter = new Filter
            {
                Type = "taxonomy",
                Title = "child A2",
                Value = @"\node A\child A2",
                Count = 7,
                Selected = true
            };
            filters.Add(filter);
            // Child A2 is marked Selected and node A is marked ChildSelected to match; node B has
            // neither flag.
            var parentA = new Filter
            {
                Type = "taxonomy",
                Title = "node A",
                Value = @"\node A",
                Count = 14,
                Items = filters,
                ChildSelected = true
            };

            filters = new List<Filter>();
            filter = new Filter
            {
                Type = "taxonomy",
                Title = "child B1",
                Value = @"\node B\child B1",
                Count = 5
            };
            filters.Add(filter);
            filter = new Filter
            {
                Type = "taxonomy",
                Title = "child B2",
                Value = @"\node B\child B2",
                Count = 7
            };
            filters.Add(filter);
            filter = new Filter
            {
                Type = "taxonomy",
                Title = "child B3",
                Value = @"\node B\child B3",
                Count = 10
            };
            filters.Add(filter);
            var parentB = new Filter
            {
                Type = "taxonomy",
                Title = "node B",
                Value = @"\node B",
                Count = 22,
                Items = filters
            };

            // Only the two parents go into the taxonomy pair; the children are reached through
            // each parent's Items.
            filters = new List<Filter> { parentA, parentB };
            answer.Add(new FilterPair { FilterType = "taxonomy", Items = filters });
            return answer;
        }
    }
}
