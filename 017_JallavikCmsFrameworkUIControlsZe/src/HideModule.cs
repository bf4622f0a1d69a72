using System;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Experimental module whose script comes from the hide.ascx template. It is kept out of the
    /// toolbox, and with the Obsolete flag false, use only warns at compile time.
    /// </summary>
    [ToolboxItem(false)]
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Experimental - Do not use in production", false)]
    public class HideModule : JavaScriptModuleBase
    {

        /// <summary>
        /// Each instance creates its own context service when it is constructed.
        /// </summary>
        protected Jallavik.Cms.Interfaces.Context.ICmsContextService cmsContextService = ServiceFactory.CreateCmsContextService();

        /// <summary>
        /// Gets or sets the relative path to the default template used in this <see cref="JavaScriptModuleBase"/>. <example>"Templates/ZenteTo/JavaScriptModules/FooJsm.ascx"</example>
        /// </summary>
        public override string DefaultTemplate
        {
            get
            {
                // Built from the CMS UI path; for example, UIPath "/ui" gives
                // "/ui/Templates/ZenteTo/JavaScriptModules/hide.ascx".
                return cmsContextService.UIPath + "/Templates/ZenteTo/JavaScriptModules/hide.ascx";
            }
        }
    }

}
