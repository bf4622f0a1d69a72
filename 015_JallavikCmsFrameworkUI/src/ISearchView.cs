/*
 * View that InternalSearchController updates with its SearchModel after each search or reset.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface ISearchView : IView
    {
        void Update(SearchModel model);
    }
}
