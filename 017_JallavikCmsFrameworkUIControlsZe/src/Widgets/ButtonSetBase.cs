using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Jallavik.Cms.Interfaces.Context;
using Newtonsoft.Json;
using static Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI;
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo ButtonSet base control
    /// </summary>
    [Designer(typeof(ZenteToControlDesigner))]
    public abstract class ButtonSetBase : InitializingCompositeWidgetBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ButtonSetBase"/> class.
        /// </summary>
        public ButtonSetBase() : base()
        {
        }

        /// <summary>
        /// Selector for the control.
        /// </summary>
        public override string Selector { get; set; }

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
        /// The ZenteTo.Button controls contained in the button set.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        [Browsable(false)]
        public virtual ButtonSetButtonCollection Buttons
        {
            // This is null unless Controls was created as a ButtonSetButtonCollection, and the
            // override that creates it is not in this class.
            get { return this.Controls as ButtonSetButtonCollection; }
        }

        /// <summary>
        /// Gets or sets the orientation of the buttons.
        /// </summary>
        /// <value>
        /// The orientation.
        /// </value>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public ButtonSetBase._orientation Orientation
        {
            get;
            set;
        }

        /// <summary>
        /// OnInit
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // The template and the button scripts are loaded only at run time. Designer rendering
            // skips both.
            if (!this.DesignMode)
            {
                ICmsContextService service = ServiceFactory.CreateCmsContextService();
                Control control = this.Page.LoadControl(service.ServerControlTemplatePath + "/ZenteTo/ButtonSet.ascx");
                this.Controls.Add(control);

                Packages.jQuery.jQueryUI.Button.Register(this);
                ThemeRoller.Register(this);
                Packages.Jallavik.CssFrameworkBase.Register(this);
            }

            base.OnInit(e);
        }

        /// <summary>
        /// OnPreRender
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPreRender(EventArgs e)
        {
            if (this.Visible)
            {
                // The selector is recomputed from ClientID on every render, so any Selector value
                // set earlier is overwritten.
                this.Selector = "#" + this.ClientID;
                this.SetInitializationScript();
            }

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

        public static string InvalidTypeMessage = "ZenteTo.ButtonSet may only contain child controls of type Jallavik.Cms.Framework.UI.ZenteTo.Button";
        public static string InvalidButtonTypeMessage = "ButtonSet should only contain buttons of type checkbox or radio button";

        /// <summary>
        /// AddParsedSubObject
        /// </summary>
        /// <param name="obj"></param>
        protected override void AddParsedSubObject(object obj)
        {
            // Only checkbox or radio Buttons are accepted. Whitespace and markup literals are
            // silently dropped, and anything else throws.
            if (obj is ZenteTo.Button)
            {
                ZenteTo.Button button = (ZenteTo.Button)obj;
                if ((button.DisplayMode != ZenteTo.Button.MarkupMode.Checkbox) &&
                    (button.DisplayMode != ZenteTo.Button.MarkupMode.RadioButton))
                {
                    throw new ArgumentException(InvalidButtonTypeMessage);
                }
                this.Controls.Add((Control)obj);
            }
            else if (!(obj is LiteralControl))
            {
                throw new ArgumentException(InvalidTypeMessage);
            }
        }

        /// <summary>
        /// RenderBeginTag
        /// </summary>
        /// <param name="writer"></param>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            // ClientID and CssClass are written unencoded into the attributes. The init script
            // finds the element by this id.
            writer.Write(
                "<div id=\"" + this.ClientID + "\" class=\"" + this.CssClass + "\">"
            );
        }

        /// <summary>
        /// RenderEndTag
        /// </summary>
        /// <param name="writer"></param>
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.Write("</div>");
        }

        /// <summary>
        /// Renders Javascript initialization to ensure code is only executed under certain conditions.
        /// </summary>
        protected override void SetInitializationScript()
        {
            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append("Jallavik.Controls.ZenteTo.ButtonSet.init('" + Selector + "');");

            JavaScriptResolver.RegisterJavaScriptBlock(this, stringBuilder.ToString(), true);

            ICmsContextService service = ServiceFactory.CreateCmsContextService();

            // The vertical plugin file is registered before the block that calls buttonsetv(),
            // which that block depends on.
            if (this.Orientation == _orientation.Vertical)
            {
                JavaScriptResolver.Create(service.UIPath + "js/jQuery/Plugins/jallavik-verticalButtonSet.js").Register(this);
                JavaScriptResolver.RegisterJavaScriptBlock(this, "$jallavik('" + Selector + "').buttonsetv();", true);
            }
        }

        /// <summary>
        /// The Button Orientation
        /// </summary>
        public enum _orientation
        {
            Horizontal,
            Vertical
        }
    }

    /// <summary>
    /// Specialized ControlCollection to contain items of type Jallavik.Cms.Framework.UI.Controls.ZenteTo.Button
    /// </summary>
    public class ButtonSetButtonCollection : ControlCollection
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="owner"></param>
        public ButtonSetButtonCollection(Control owner) : base(owner) { }

        /// <summary>
        /// Typesafe implementation of Add
        /// </summary>
        /// <param name="button"></param>
        public override void Add(Control button)
        {
            if (!(button is ZenteTo.Button))
            {
                throw new ArgumentException(ButtonSetBase.InvalidTypeMessage);
            }
            base.Add(button);
        }

        /// <summary>
        /// Typesafe implementation of AddAt
        /// </summary>
        /// <param name="index"></param>
        /// <param name="button"></param>
        public override void AddAt(int index, Control button)
        {
            if (!(button is ZenteTo.Button))
            {
                throw new ArgumentException(ButtonSetBase.InvalidTypeMessage);
            }
            base.AddAt(index, button);
        }

        /// <summary>
        /// Typesafe implementation of item member
        /// </summary>
        public new ZenteTo.Button this[int i]
        {
            get { return ((ZenteTo.Button)base[i]); }
        }

    }
}
