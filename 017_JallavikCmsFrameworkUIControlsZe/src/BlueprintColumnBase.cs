#pragma warning disable 1591
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// BlueprintColumn - container for Blueprint Column
    /// </summary>
    [PersistChildren(true)]
    [ParseChildren(false)]
    public abstract class BlueprintColumnBase : WebControl
    {
        private List<String> cssClasses;
        private Boolean isLast;
        private Int64 span;
        private Int64 append;
        private Int64 prepend;
        private Int64 push;
        private Int64 pull;
        private String cssClass;
        private Boolean colBorder;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the BlueprintColumnBase class.
        /// </summary>
        public BlueprintColumnBase()
            : base()
        {
            // The list lives as long as the control and is filled in RenderBeginTag.
            this.cssClasses = new List<String>();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Getter/Setter for property IsLast.
        /// </summary>
        /// <remarks>
        /// This class is intended for composition ordering and should not contain any row content.
        /// </remarks>
        public Boolean IsLast
        {
            get;
            set;
        }


        /// <summary>
        /// Getter/Setter for property span.
        /// </summary>
        /// <remarks>
        /// Adjust columns between 1 - 24 based on how many columns you want to span.
        /// This class serves as an visual aid for alignment and spacing of rows and columns.
        /// </remarks>
        public Int64 Span
        {
            get;
            set;
        }

        /// <summary>
        /// Getter/Setter for property append.
        /// </summary>
        /// <remarks>
        /// Adjust columns between 1 - 24 based on how many columns you want to append.
        /// This class serves as an visual aid for alignment and spacing of rows and columns.
        /// </remarks>
        public Int64 Append
        {
            get;
            set;
        }

        /// <summary>
        /// Getter/Setter for property prepend.
        /// </summary>
        /// <remarks>
        /// Adjust columns between 1 - 24 based on how many columns you want to prepend.
        /// This class serves as an visual aid for alignment and spacing of rows and columns.
        /// </remarks>
        public Int64 Prepend
        {
            get;
            set;
        }

        /// <summary>
        /// Getter/Setter for property push.
        /// </summary>
        /// <remarks>
        /// Adjust columns between 1 - 24 based on how many columns you want to push.
        /// This class serves as an visual aid for alignment and spacing of rows and columns.
        /// </remarks>
        public Int64 Push
        {
            get;
            set;
        }

        /// <summary>
        /// Getter/Setter for property pull.
        /// </summary>
        /// <remarks>
        /// Adjust columns between 1 - 24 based on how many columns you want to pull.
        /// This class serves as an visual aid for alignment and spacing of rows and columns.
        /// </remarks>
        public Int64 Pull
        {
            get;
            set;
        }

        /// <summary>
        /// Getter/Setter for property column border.
        /// </summary>
        /// <remarks>
        /// Whether or not should have a border.
        /// This class serves as an visual aid for alignment and spacing of rows and columns.
        /// </remarks>
        public Boolean ColumnBorder
        {
            get;
            set;
        }

        /// <summary>
        /// Getter/Setter for property border.
        /// </summary>
        /// <remarks>
        /// This class serves as an visual aid for alignment and spacing of rows and columns.
        /// </remarks>
        public Boolean Border
        {
            get;
            set;
        }

        #endregion

        #region Hiding properties not appropriate for this control

        /// <summary>
        /// Gets or sets a value indicating whether the control will maintain
        /// view state and consequently retain any state information
        /// between round trips to the server.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(false)]
        public override bool EnableViewState
        {
            // EnableViewState stays visible to code but is hidden from the property grid.
            get { return base.EnableViewState; }
            set { base.EnableViewState = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the control will maintain
        /// view state and consequently retain any state information
        /// between round trips to the server.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(false)]
        public override System.Web.UI.ViewStateMode ViewStateMode
        {
            get { return base.ViewStateMode; }
            set { base.ViewStateMode = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override string AccessKey
        {
            get { return base.AccessKey; }
            set { base.AccessKey = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DefaultValue(System.Web.UI.ClientIDMode.Predictable)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Web.UI.ClientIDMode ClientIDMode
        {
            // The getter always returns Predictable, so ClientID in the emitted id attribute
            // follows that scheme.
            get { return System.Web.UI.ClientIDMode.Predictable; }
            set { base.ClientIDMode = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override short TabIndex
        {
            get { return base.TabIndex; }
            set { base.TabIndex = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Drawing.Color BackColor
        {
            get { return base.BackColor; }
            set { base.BackColor = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Drawing.Color BorderColor
        {
            get { return base.BorderColor; }
            set { base.BorderColor = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Web.UI.WebControls.BorderStyle BorderStyle
        {
            get { return base.BorderStyle; }
            set { base.BorderStyle = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Web.UI.WebControls.Unit BorderWidth
        {
            get { return base.BorderWidth; }
            set { base.BorderWidth = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Web.UI.WebControls.FontInfo Font
        {
            get { return base.Font; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Drawing.Color ForeColor
        {
            get { return base.ForeColor; }
            set { base.ForeColor = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override bool EnableTheming
        {
            get { return base.EnableTheming; }
            set { base.EnableTheming = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override string SkinID
        {
            get { return base.SkinID; }
            set { base.SkinID = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override string ToolTip
        {
            get { return base.ToolTip; }
            set { base.ToolTip = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Web.UI.WebControls.Unit Height
        {
            get { return base.Height; }
            set { base.Height = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override System.Web.UI.WebControls.Unit Width
        {
            get { return base.Width; }
            set { base.Width = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Browsable(false), Bindable(false)]
        public override Boolean Enabled
        {
            get { return base.Enabled; }
            set { base.Enabled = value; }
        }

        #endregion

        /// <summary>
        /// Initializes the Blueprint Column instance.
        /// </summary>
        /// <remarks>
        /// Ensures that the ID of the control is set if it is not supplied by the user.
        /// </remarks>
        /// <param name="e">EventArgs passed by the OnInit() method</param>
        protected override void OnInit(EventArgs e)
        {
            if (String.IsNullOrEmpty(this.ID) == true)
            {
                // The ID is set only when none is given. The naming container generates a unique
                // automatic ID, so sibling columns without IDs do not collide.
                this.EnsureID();
            }

            base.OnInit(e);
        }

        /// <summary>
        /// Registers the Blueprint Grid assets when the control is visible.
        /// </summary>
        /// <param name="e">
        /// A <see cref="System.EventArgs"/> that contains the event data.
        /// </param>
        protected override void OnPreRender(EventArgs e)
        {
            // The base PreRender runs first, and the grid stylesheet is registered only while the
            // column is visible.
            base.OnPreRender(e);
            if (this.Visible == true)
            {
                Packages.Blueprint.Grid.Register(this);
            }
        }

        protected override void Render(HtmlTextWriter writer)
        {
            // This throws unless the column is inside a server form.
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }

        /// <summary>
        /// Renders the start tag and attributes for the Blueprint Column control.
        /// </summary>
        /// <param name="writer">HtmlTextWriter object that contains the HTML markup for the server control.</param>
        /// <remarks>
        /// This method:
        /// <ul>
        /// <li>Sets up a CSS class list with the appropriate Blueprint Grid classes
        /// for the column's span, push, pull, append, prepend and border settings.</li>
        /// <li>Check what CSS classes were provided through the declatation and include them in the list.</li>
        /// </ul>
        /// </remarks>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {

            // Flesh out with the rest of the CSS classes provided through markup.
            this.cssClasses.Add("zenteto-control");
            // The two base classes are always present. The Blueprint classes follow in a fixed
            // order: last, span, push, pull, append, prepend, then the user CssClass, colborder
            // and border.
            this.cssClasses.Add("zenteto-blueprintColumn");

            if (this.IsLast == true)
            {
                this.cssClasses.Add("last");
            }

            // Zero or negative values emit no class. Positive values are not clamped, so a value
            // above the 1–24 range still yields a class name such as "span-30".
            if (this.Span > 0)
            {
                // For example, Span=8, Push=2 and IsLast=true yield "zenteto-control
                // zenteto-blueprintColumn last span-8 push-2".
                this.cssClasses.Add("span-" + this.Span);
            }

            if (this.Push > 0)
            {
                this.cssClasses.Add("push-" + this.Push);
            }

            if (this.Pull > 0)
            {
                this.cssClasses.Add("pull-" + this.Pull);
            }

            if (this.Append > 0)
            {
                this.cssClasses.Add("append-" + this.Append);
            }

            if (this.Prepend > 0)
            {
                this.cssClasses.Add("prepend-" + this.Prepend);
            }

            if (!String.IsNullOrEmpty(this.CssClass))
            {
                // The user class comes after the grid classes and before the border classes.
                this.cssClasses.Add(this.CssClass.ToString());
            }

            if (this.ColumnBorder == true)
            {
                this.cssClasses.Add("colborder");
            }

            if (this.Border == true)
            {
                this.cssClasses.Add("border");
            }

            if (this.cssClasses.ToArray().Length > 0)
            {
                // For example, the output is: <div id="ctl_Col" class="zenteto-control
                // zenteto-blueprintColumn span-8">.
                writer.Write("<div id=\"" + this.ClientID + "\" class=\"" + String.Join(" ", this.cssClasses.ToArray()) + "\">");
            }
            else
            {
                writer.Write("<div id=\"" + this.ClientID + "\"\">");
            }
        }

        /// <summary>
        /// Renders the closing tag of the Blueprint Column.
        /// </summary>
        /// <param name="writer">
        /// HtmlTextWriter to which the closing tag is written.
        /// </param>
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            writer.Write("</div>");
        }
    }
}
#pragma warning restore 1591
