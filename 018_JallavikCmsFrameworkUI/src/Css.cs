namespace Jallavik.Cms.Framework.UI
{
    using Jallavik.Cms.Framework.UI.Registration;
    using Jallavik.Cms.Interfaces.Context;
    using System.Linq;

    /// <summary>
    /// Manages CSS resource registration.
    /// </summary>
    public class Css : CssResolver
    {
        /// <summary>
        /// Registers a CSS resource.    
        /// </summary>
        /// <param name="control">The control to which to register the resource.</param>
        /// <param name="path">The path to the CSS resource file.</param>
        /// <param name="browserTarget">The target for the resource.</param>
        /// <param name="aggregate">Whether to aggregate (i.e., combine scripts).</param>
        /// <param name="media">The media specification to use for the registered resource.</param>
        public static new void Register(
            System.Web.UI.Control control,
            string path,
            BrowserTarget browserTarget = BrowserTarget.All,
            bool aggregate = true,
            string media = "")
        {
            try
            {
                // This overload catches every RegistrationException and only logs it, including
                // Error level. CssResolver.Register rethrows Error-level exceptions.
                Css.Create(path, browserTarget, media).Register(control, aggregate);
            }
            catch (RegistrationException ex)
            {
                Css.Log(ex);
            }
        }

        /// <summary>
        /// Registers the file in the page header. This operation aggregates and does not prepend.
        /// </summary>
        /// <param name="control">The control with which to register the file.</param>
        public override void Register(System.Web.UI.Control control)
        {
            try
            {
                // Calls the internal overload with aggregate set to true and prepend set to false,
                // and swallows Error-level exceptions by logging them.
                this.Register(control, true, false);
            }
            catch (RegistrationException ex)
            {
                Css.Log(ex);
            }
        }
        
        /// <summary>
        ///     Registers the file with a control, specifying whether to aggregate.
        /// </summary>
        /// <param name="control">The control with which to register the file.</param>
        /// <param name="aggregate">Specifies whether to aggregate the file.</param>
        public override void Register(System.Web.UI.Control control, bool aggregate = true)
        {
            try
            {
                // Prepend is always false here; only internal callers can prepend.
                this.Register(control, aggregate, false);
            }
            catch (RegistrationException ex)
            {
                Css.Log(ex);
            }
        }
    }
}
