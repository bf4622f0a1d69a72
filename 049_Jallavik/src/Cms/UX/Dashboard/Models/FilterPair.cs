using System.Collections.Generic;

namespace Jallavik.Cms.UX.Dashboard.Models
{
    /// <summary>
    /// A filter as a pair. In a query it is the name and the value to filter on; in a query's
    /// response it is a filter type with the filters on offer of that type.
    /// </summary>
    public class FilterPair
    {
        public string FilterName { get; set; }

        public string FilterValue { get; set; }

        public string FilterType { get; set; }

        public IEnumerable<Filter> Items { get; set; }
    }
}
