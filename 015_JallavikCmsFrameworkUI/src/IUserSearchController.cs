/*
 * User search controller that also takes pagers through IPageable. It offers directory searches by
 * a DirectorySearchType, optionally narrowed to one first letter, a basic text search, and an
 * advanced search over a UserPropertyFilter list. UpdateFilters takes the same arguments as
 * AdvancedSearch.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI
{
    public interface IUserSearchController : IController<IUserSearchView>, IPageable
    {
        void Initialize();

        void DirectorySearch(DirectorySearchType type, string advancedQueryText, SortableProperty orderBy,
            IEnumerable<Refinement> refiners);

        void DirectorySearch(DirectorySearchType type, char firstLetter, string advancedQueryText, SortableProperty orderBy,
            IEnumerable<Refinement> refiners);

        void BasicSearch(string queryText, string advancedQueryText, SortableProperty orderBy,
            IEnumerable<Refinement> refiners);

        void AdvancedSearch(List<UserPropertyFilter> filters, SortableProperty orderBy, IEnumerable<Refinement> refiners);

        void UpdateFilters(List<UserPropertyFilter> filters, SortableProperty orderBy, IEnumerable<Refinement> refiners);
    }
}
