using System.Collections.Generic;

namespace Jallavik.Cms.UX.Dashboard.Models
{
    /// <summary>
    /// One filter on offer (a language, a taxonomy node), with how many results it holds and the
    /// filters below it.
    /// </summary>
    public class Filter
    {
        public string Type { get; set; }

        public string Title { get; set; }

        public string Value { get; set; }

        public int Count { get; set; }

        public bool Selected { get; set; }

        public bool ChildSelected { get; set; }

        public IEnumerable<Filter> Items { get; set; }
    }
}
