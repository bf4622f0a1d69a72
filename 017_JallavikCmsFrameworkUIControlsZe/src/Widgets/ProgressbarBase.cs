using System;
using System.Linq;
using System.Text;
using System.Web.UI;
using Jallavik.Cms.Interfaces.Context;
using Newtonsoft.Json;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Progressbar base control.
    /// </summary>
    [ParseChildren(ChildrenAsProperties = true)]
    public abstract class ProgressbarBase : InitializingWidgetBase, INamingContainer
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProgressbarBase"/> class.
        /// </summary>
        public ProgressbarBase()
        {
            // Both option objects exist from construction, so property setters such as Value and
            // OnClientChange can write through them before initialisation.
            Options = new ProgressbarOptions();
            ClientEvents = new ProgressbarEvents();
            AutoHide = false;
        }

        /// <summary>
        /// OnInit Event.
        /// </summary>
        /// <param name="e">The event data.</param>
        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                ICmsContextService service = ServiceFactory.CreateCmsContextService();
                // The template is added during OnInit so its child controls join the lifecycle
                // before view state and postback processing.
                Control control = this.Page.LoadControl(service.ServerControlTemplatePath + "/ZenteTo/Progressbar.ascx");
                this.Controls.Add(control);
            }

            base.OnInit(e);
        }

        /// <summary>
        /// OnPreRender.
        /// </summary>
        /// <param name="e">Event arguments.</param>
        protected override void OnPreRender(EventArgs e)
        {
            // The widget script is registered before the init block that calls progressbar(),
            // since that block depends on it.
            Packages.jQuery.jQueryUI.Progressbar.Register(this);            
            SetInitializationScript();
           
            base.OnPreRender(e);
        }

        /// <summary>
        /// Provides html rendering.
        /// </summary>
        /// <param name="writer">The HTML stream receiving the rendering of this em</param>
        protected override void Render(System.Web.UI.HtmlTextWriter writer)
        {
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }

        #region Public Properties

        /// <summary>
        /// Selector for the progressbar control.
        /// </summary>
        public override string Selector { get; set; }

        /// <summary>
        /// Flag which determines whether the control will automatically hide itself on completion.
        /// </summary>
        public bool AutoHide { get; set; }

        /// <summary>
        /// Value. 
        /// </summary>
        public int Value
        {
            get
            {
                return Options.Value;
            }

            set
            {
                Options.Value = value;
            }
        }

        /// <summary>
        /// OnClientChange event callback hook.
        /// </summary>
        public string OnClientChange
        {
            get
            {
                return ClientEvents.Change;
            }

            set
            {
                ClientEvents.Change = value;
            }
        }

        /// <summary>
        /// OnClientComplete event callback hook.
        /// </summary>
        public string OnClientComplete
        {
            get
            {
                return ClientEvents.Complete;
            }

            set
            {
                ClientEvents.Complete = value;
            }
        }

        /// <summary>
        /// Gets or Sets the Options to be used in the Javascript initialization.
        /// </summary>
        [Browsable(false), Bindable(false), EditorBrowsable(EditorBrowsableState.Never)]
        internal ProgressbarOptions Options { get; set; }

        /// <summary>
        /// Gets or Sets the ClientEvents to be used in the Javascript initialization.
        /// </summary>
        [Browsable(false), Bindable(false), EditorBrowsable(EditorBrowsableState.Never)]
        internal ProgressbarEvents ClientEvents { get; set; }

        #endregion

        /// <summary>
        /// Sets JS calls to ensure JS init scripts are added to output.
        /// </summary>
        protected override void SetInitializationScript()
        {           
            // The output is a call such as progressbar({ options, events }). When neither part has
            // JSON, it is progressbar();.
            StringBuilder sb = new StringBuilder();            
            sb.Append("$jallavik(\"" + this.Selector + "\").progressbar(");

            if (Options.HasJson || ClientEvents.HasJson)
            {
                sb.Append("{" + Environment.NewLine);
                if (Options.HasJson)
                {
                    sb.Append(Options.ToJsonString());
                    // A comma is written only when both parts are present, so a lone part never
                    // leaves a trailing comma.
                    if (ClientEvents.HasJson) sb.Append("," + Environment.NewLine);
                }
                if (ClientEvents.HasJson) sb.Append(ClientEvents.ToJsonString() + Environment.NewLine);
                
                sb.Append("}");
            }

            sb.Append(");" + Environment.NewLine);

            JavaScriptResolver.RegisterJavaScriptBlock(this, sb.ToString(), true);
        }
    }
}
