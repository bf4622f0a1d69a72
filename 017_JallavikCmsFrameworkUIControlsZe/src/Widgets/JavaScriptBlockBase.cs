using System;
using System.Linq;
using System.Text;
using System.IO;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using System.Web;
using System.Web.UI;
using System.Web.Caching;
using Jallavik.Cms.Framework.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo JavaScript block
    /// </summary>
    [ParseChildren(true, "ScriptTemplate")]
    public abstract class JavaScriptBlockBase: RegistrationControlBase, INamingContainer
    {
        /// <summary>
        /// Execution mode values
        /// </summary>
        public enum ExecutionModeValue
        {
            /// <summary>
            /// The script is written where the control is parsed, without waiting for the
            /// framework's ready hook.
            /// </summary>
            OnParse,

            OnJallavikReady
        }

        /// <summary>
        /// Constructor for this component.
        /// </summary>
        public JavaScriptBlockBase()
        {
            // Scripts wait for the ready hook unless the page sets ExecutionMode explicitly.
            this.ExecutionMode = ExecutionModeValue.OnJallavikReady;
            // ScriptControl is never added to Controls, so the template output appears only
            // through Register and is not rendered in place.
            this.ScriptControl = new Control();
            script = new StringBuilder();
        }

         /// <summary>
        /// Template for rendering the inner contents of the control.
        /// </summary>
        [TemplateContainer(typeof(Widgets.JavaScriptBlockBase))]
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        [TemplateInstance(TemplateInstance.Single)]
        public ITemplate ScriptTemplate
        {
            get;
            set;
        }

        private Control ScriptControl
        {
            get;
            set;
        }
        private StringBuilder script;

        /// <summary>
        /// The execution mode property.
        /// </summary>
        public ExecutionModeValue ExecutionMode 
        { 
            get; 
            set; 
        }

        /// <summary>
        /// Property to indicate if the property holds a script block
        /// </summary>
        protected override bool IsBlock
        {
            get 
            { 
                return true;
            } 
        }

        /// <summary>
        /// Event that occurs when the control is done initializing.
        /// </summary>
        /// <param name="e">The event args to use during initialization.</param>
        protected override void OnInit(EventArgs e)
        {
            // The head is rejected because registration depends on the form: Render calls
            // VerifyRenderingInServerForm.
            if (Parent is System.Web.UI.HtmlControls.HtmlHead)
            {
                throw new NotSupportedException("ZenteTo.JavaScriptBlock control must be placed inside <form> tag.  This control cannot be placed inside <head>.");
            }

            base.OnInit(e);
        }

        /// <summary>
        /// Event that occurs when the control pre-renders on the page.
        /// </summary>
        /// <param name="e">The event args to user during pre-render.</param>
        protected override void OnPreRender(EventArgs e)
        {
            if (ScriptTemplate != null)
            {
                // The template is instantiated during PreRender, so data-binding expressions in
                // the script see values set in Load and in postback events.
                this.ScriptTemplate.InstantiateIn(this.ScriptControl);
                this.ScriptControl.DataBind();
            }

            base.OnPreRender(e);
        }

        /// <summary>
        /// Registers JavaScript dependencies with the framework if an AJAX call did not occur.
        /// </summary>
        protected override void Register()
        {
            // Rendering appends to the shared script buffer, so if Register runs twice on one
            // instance the script is doubled.
            HtmlTextWriter writer = new HtmlTextWriter(new StringWriter(this.script));
            this.ScriptControl.RenderControl(writer);

            // Whitespace counts as content here, so a template holding only blank lines is still
            // registered.
            if (!string.IsNullOrEmpty(this.script.ToString()))
            {
                bool isOnJallavikReady = (this.ExecutionMode == ExecutionModeValue.OnJallavikReady);
                JavaScriptResolver.RegisterJavaScriptBlock(this, this.script.ToString(), isOnJallavikReady);
            }
        }
    }
}
