namespace Jallavik.Cms.Framework.Search
{
    /// <summary>
    /// A search criteria filter: a single condition (SearchCriteriaFilter) or a group of them
    /// (SearchCriteriaFilterGroup).
    /// </summary>
    public interface ISearchCriteriaFilter
    {
    }
}
