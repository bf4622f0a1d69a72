/*
 * Defines page operations built around PageData. Create and Copy hand back the new page through an
 * out parameter, while Save, CheckIn, CheckOut, Revert, Publish and Delete act on a page the
 * caller already holds. Every member except Show returns a bool, so callers check that result
 * before relying on any out value.
 */
#region Using
using Jallavik.Cms.Common;
#endregion

namespace Jallavik.Cms.PageBuilder
{
    public interface IPageController
    {
        bool Create(string title, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData pageinfo, bool isAllowToSearch);

        bool Save(PageData pageinfo);

        bool CheckIn(PageData pageinfo);

        bool CheckOut(PageData pageinfo);

        bool Revert(PageData pageinfo);

        bool Publish(PageData pageinfo);

        /// <summary>
        /// This overload also returns the page's ContentBase alongside its PageData.
        /// </summary>
        bool Get(long id, out PageData pageinfo, out ContentBase contentdata, bool preview);

        bool Get(long id, out PageData pageinfo, bool preview);

        bool Delete(PageData pageinfo);

        void Show(long id, bool preview);

        //This commit copies a specified page, and returns the PageData object for the new page.
        bool Copy(PageData input, long folderid, string aliasname, int languageid, long wireframeid, string metaInfoXml, string summary, out PageData output, bool isAllowToSearch);

        //Get the wigetdata information
        bool myWidget(string DropID, out WidgetData pageinfo);
    }
}
