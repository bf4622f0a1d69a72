/*
 * Passes prepend as the opposite of the AJAX check, so that on ordinary requests the core files
 * would be placed before other registered files.
 */
namespace Jallavik.Cms.Framework.UI
{
    using System.Web;
    using System.Web.UI;

    public class CorePackage : Package
    {
        public override void RegisterCss(Control control, bool aggregate = true)
        {
            this.RegisterCss(control, aggregate, !RegisterUtilities.IsAjax(control));        
        }

        public override void RegisterJS(Control control, bool aggregate = true)
        {
            this.RegisterJS(control, aggregate, !RegisterUtilities.IsAjax(control));
        }

        public override void Register(Control control, bool aggregate = true)
        {
            // Package.Register forces prepend to true for any CorePackage, so here the AJAX check
            // does not change the order.
            this.Register(control, aggregate, !RegisterUtilities.IsAjax(control));
        }
    }
}
