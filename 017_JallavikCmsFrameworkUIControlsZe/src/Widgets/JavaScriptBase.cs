using System;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo, JavaScript Component
    /// </summary>
    public abstract class JavaScriptBase : RegistrationFileControlBase
    {
        /// <summary>
        /// Overrid the IsBlock property
        /// </summary>
        protected override bool IsBlock
        { 
            get 
            { 
                return false;
            }
        }

        /// <summary>
        /// Event that occurs when the component is being initialized
        /// </summary>
        /// <param name="e">Arguments to use during initialization.</param>
        protected override void OnInit(EventArgs e)
        {
            // base.OnInit is not called here, so Init event handlers attached to this control do
            // not run.
            if (Parent is System.Web.UI.HtmlControls.HtmlHead)
            {
                throw new NotSupportedException("ZenteTo.JavaScript control must be placed inside <form> tag.  This control cannot be placed inside <head>.");
            }
        }

        /// <summary>
        /// Registers dependencies with Jallavik JavaScript Framework
        /// </summary>
        protected override void Register()
        {
            // An empty Path registers nothing, including the core script package.
            if (!string.IsNullOrEmpty(Path))
            {
                Packages.JallavikCoreJS.Register(this);

                ICmsContextService contextService = ServiceFactory.CreateCmsContextService();
                // Path is resolved to a virtual path before registration, and the Aggregate flag
                // is passed through unchanged.
                JavaScriptResolver.Register(this, contextService.VirtualPath(Path), Aggregate);
            }
        }
    }
}
