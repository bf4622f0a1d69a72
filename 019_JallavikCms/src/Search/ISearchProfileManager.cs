/*
 * Looks up a search profile from criteria and gives the default profile's name.
 */
namespace Jallavik.Cms.Search
{
    using Jallavik.Cms.Interfaces.Search.SearchProfiles;

    public interface ISearchProfileManager
    {
        SearchProfile GetSearchProfile(SearchProfileCriteria criteria);

        string GetDefaultSearchProfileName();
    }
}
