/*
 * Unlike ISearchService, these user searches return their result lists directly. The two filter
 * getters return UserPropertyFilter lists, one general and one for directory search.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI
{
    public interface IUserSearchService
    {
        List<UserPropertyFilter> GetAvailableFilters();
        List<UserPropertyFilter> GetDirectorySearchFilters();
        List<UserSearchResultData> BasicSearch(UserSearchModel model);
        List<UserSearchResultData> DirectorySearch(UserSearchModel model);
        List<UserSearchResultData> AdvancedSearch(UserSearchModel model);
    }
}
