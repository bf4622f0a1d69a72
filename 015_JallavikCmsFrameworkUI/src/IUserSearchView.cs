/*
 * View updated with a UserSearchModel after user searches.
 */
namespace Jallavik.Cms.Framework.UI
{
    public interface IUserSearchView : IView
    {
        void Update(UserSearchModel model);
    }
}
