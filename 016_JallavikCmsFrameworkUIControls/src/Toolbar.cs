/*
 * Registers the UX script package during Page.PreRenderComplete for a logged-in CMS user on an
 * HTML5 device, excluding the built-in account; it never renders markup itself.
 */
namespace Jallavik.Cms.Framework.UI.Controls
{
    using System;
    using System.Drawing;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    /// <summary>
    /// Server control that registers the editing toolbar for logged-in CMS users on HTML5 devices.
    /// </summary>
    [ToolboxData("<{0}:Toolbar runat=server></{0}:Toolbar>")]
    [ToolboxBitmap(typeof(Toolbar), "Resources.Jallavik.bmp")]
    public class Toolbar : System.Web.UI.Control
    {
        private const long BuiltInUserId = Jallavik.Cms.Common.EkConstants.BuiltIn;

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            this.Page.PreRenderComplete += new EventHandler(this.Page_PreRenderComplete);
        }

        private void Page_PreRenderComplete(object sender, EventArgs e)
        {
            Jallavik.Cms.Interfaces.Context.ICmsContextService cmsContextService = Framework.UI.ServiceFactory.CreateCmsContextService();

            Jallavik.Cms.User.IUser userService = Jallavik.Cms.ObjectFactory.GetUser();

            // All four conditions must hold, and the user id must differ from the built-in
            // constant.
            if (userService.IsLoggedIn && userService.IsCmsUser && userService.RequestInformation.UserId != BuiltInUserId && cmsContextService.IsDeviceHTML5)
            {
                Packages.Jallavik.UX.Register(this, true);
            }
        }

        /// <summary>
        /// Intentionally empty, so the control adds only registered resources to the page.
        /// </summary>
        protected override void Render(HtmlTextWriter writer) { }
    }
}
