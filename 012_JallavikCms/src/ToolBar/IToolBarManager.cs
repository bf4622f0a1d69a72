using Jallavik.Cms.Common;

namespace Jallavik.Cms.ToolBar
{
    using ContractRoot = Jallavik.Cms.ICmsObject;

    /// <summary>
    /// Produces the toolbar for a menu object, either as markup or as data.
    /// </summary>
    public interface IToolBarManager : ContractRoot
    {
        /// <summary>
        /// Gets the toolbar markup for the given menu object.
        /// </summary>
        string GetToolbarMarkup(EkWebMenuObjInfo webInfo);

        /// <summary>
        /// Gets the toolbar data for the given menu object.
        /// </summary>
        ToolbarData GetToolbarData(EkWebMenuObjInfo webInfo);
    }
}
