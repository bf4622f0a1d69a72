using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Jallavik.Cms.Interfaces.Context;
using Newtonsoft.Json;
using HtmlAgilityPack;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Message base control.
    /// </summary>
    [ParseChildren(true)]
    [PersistChildren(false)]
    public abstract class MessageBase : CompositeWidgetBase, INamingContainer
    {
        private string text;

        /// <summary>
        /// Gets a value that represents the message icon and color.
        /// </summary>
        [Browsable(false)]
        public abstract string ControlClass { get; }

        /// <summary>
        /// Gets a value that represents the message icon.
        /// </summary>
        [Browsable(false)]
        public abstract string IconClass { get; }

        /// <summary>
        /// Setting the text replaces ContentTemplate with a template built from that text, so the
        /// last of Text or ContentTemplate to be assigned wins.
        /// </summary>
        public string Text
        {
            get
            {
                return text;
            }

            set
            {
                text = value;
                // The template captures the value at assignment time. Changing the field later
                // does not update an already built template.
                this.ContentTemplate = new MessageTextTemplate(text);
            }
        }

        /// <summary>
        /// Gets or sets the message content template.
        /// </summary>
        [TemplateContainer(typeof(MessageBase))]
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        [TemplateInstance(TemplateInstance.Single)]
        [Browsable(false)]
        [DefaultValue(typeof(ITemplate), "")]
        [Description("Message content template")]
        public virtual ITemplate ContentTemplate
        {
            get; set;
        }

        /// <summary>
        /// The message template is loaded and added only outside the designer. base.OnInit is also
        /// called only in that branch, so in design mode the base initialisation is skipped.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            if (!this.DesignMode)
            {
                ICmsContextService service = ServiceFactory.CreateCmsContextService();
                Control control = this.Page.LoadControl(service.ServerControlTemplatePath + "/ZenteTo/Message.ascx");
                this.Controls.Add(control);
                base.OnInit(e);
            }
        }

        protected override void Render(System.Web.UI.HtmlTextWriter writer)
        {
            // This throws if the control is rendered outside a server-side form tag.
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }
    
        /// <summary>
        /// Gets or sets a value indicating whether this control is enabled for user interaction.  This property is not supported in this context.
        /// </summary>
        /// <value><c>true</c> if enabled; otherwise, <c>false</c>.</value>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override bool Enabled
        {
            get
            {
                return base.Enabled;
            }

            set
            {
                base.Enabled = value;
            }
        }

        /// <summary>
        /// This property is not supported in this context.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [DefaultValue(ClientIDMode.Predictable)]
        public override ClientIDMode ClientIDMode
        {
            // The getter always reports Predictable, whatever the setter was given, while the
            // setter still stores the value on the base.
            get
            {
                return ClientIDMode.Predictable;
            }

            set
            {
                base.ClientIDMode = value;
            }
        }

        /// <summary>
        /// This property is not supported in this context.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        public override short TabIndex
        {
            get
            {
                return base.TabIndex;
            }

            set
            {
                base.TabIndex = value;
            }
        }           
    }
}
