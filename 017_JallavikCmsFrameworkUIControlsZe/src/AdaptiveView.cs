/*
 * Holds one view of an AdaptiveMultiView with the keys it is matched on: GroupId is compared with
 * a device or breakpoint Id, GroupType picks which of the two applies, and IsDefaultView marks the
 * last-resort choice.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System.ComponentModel;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    using Jallavik.Cms.Framework.UI;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo;

    /// <summary>
    ///     Represents a View in an AdaptiveMultiView control.
    /// </summary>
    [ParseChildren(false)]
    [ToolboxData("<{0}:AdaptiveView runat=server></{0}:AdaptiveView>")]
    [Designer(typeof(ZenteToControlDesigner))]
    public class AdaptiveView : View
    {
        #region Properties

        public long GroupId { get; set; }
        public AdaptiveViewGroupType GroupType { get; set; }
        public bool IsDefaultView { get; set; }
        #endregion
    }
}
