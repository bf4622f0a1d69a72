using System.Collections.Generic;
using Jallavik.Cms.UX.Dashboard.Models;

namespace Jallavik.Cms.UX.Dashboard
{
    /// <summary>
    /// A dashboard search: its text, order, page and filters. Every part is optional; the query
    /// service fills in its defaults (page 1, 10 a page).
    /// </summary>
    public class Query
    {
        public string Text { get; set; }

        public string OrderBy { get; set; }

        public bool? OrderAscending { get; set; }

        public int? PageNumber { get; set; }

        public int? PageSize { get; set; }

        /// <summary>
        /// The filters of the search, each a FilterName and FilterValue.
        /// </summary>
        public List<FilterPair> Filters { get; set; }
    }
}
