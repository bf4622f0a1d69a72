/*
 * A web control that wraps its child content in one div element and registers Blueprint stylesheet
 * packages for the page. During PreRender a visible instance always registers the grid package and
 * then each optional package whose boolean flag is set. Rendering needs a server-side form and
 * then runs through the overridden begin and end tags. The begin tag writes only an id and a class
 * list, made of three fixed classes plus CssClass. Many inherited styling and behaviour properties
 * are overridden only to hide them and turn any compiled use into an error; apart from
 * ClientIDMode's getter, they forward to the base.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    /// <summary>
    /// Blueprint base control
    /// </summary>
    [ParseChildren(false)]
    [PersistChildren(false)]
    public abstract class BlueprintBase : WebControl
    {
        private List<string> cssClasses;

        /// <summary>
        /// Constructor
        /// </summary>
        public BlueprintBase()
        {
            // The list is created here so that RenderBeginTag can add class names to it without a
            // null check.
            this.cssClasses = new List<string>();
        }

        /// <summary>
        /// Gets or sets whether all Blueprint CSS should be registered.
        /// </summary>
        public bool RegisterAllCss { get; set; }

        /// <summary>
        /// Gets or sets whether the Blueprint Forms CSS should be registered.
        /// </summary>
        public bool RegisterFormsCss { get; set; }

        /// <summary>
        /// Gets or sets whether the Blueprint Ie CSS should be registered.
        /// </summary>
        public bool RegisterIeCss { get; set; }

        /// <summary>
        /// Gets or sets whether the Blueprint Print CSS should be registered.
        /// </summary>
        public bool RegisterPrintCss { get; set; }

        /// <summary>
        /// Gets or sets whether the Blueprint Reset CSS should be registered.
        /// </summary>
        public bool RegisterResetCss { get; set; }

        /// <summary>
        /// Gets or sets whether the Blueprint Typography CSS should be registered.
        /// </summary>
        public bool RegisterTypographyCss { get; set; }

        /// <summary>
        /// Gets or sets whether the Blueprint Screen CSS should be registered.
        /// </summary>
        public bool RegisterScreenCss { get; set; }

        /// <summary>
        /// Gets or sets whether View State is enabled.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public override bool EnableViewState
        {
            // Browsable(false) hides this from the designer property grid, while
            // EditorBrowsable(Always) keeps it in code completion; the accessors simply forward to
            // the base.
            get
            {
                return base.EnableViewState;
            }

            set
            {
                base.EnableViewState = value;
            }
        }

        /// <summary>
        /// Gets or sets the view state mode.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public override ViewStateMode ViewStateMode
        {
            // Same attribute pairing as EnableViewState: hidden in the designer, visible to code,
            // with pure pass-through accessors.
            get
            {
                return base.ViewStateMode;
            }

            set
            {
                base.ViewStateMode = value;
            }
        }
        
        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string AccessKey
        {
            // Obsolete with error set to true makes any compiled reference to this property a
            // build error, even though the accessors still forward to the base.
            get
            {
                return base.AccessKey;
            }

            set
            {
                base.AccessKey = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DefaultValue(ClientIDMode.Predictable)]
        public override ClientIDMode ClientIDMode
        {
            get
            {
                // Reads always return Predictable, whatever was assigned: after setting Static,
                // reading this property still gives Predictable.
                return ClientIDMode.Predictable;
            }

            set
            {
                // The assigned value is stored on the base, but the getter above never reads it
                // back.
                base.ClientIDMode = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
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

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }

            set
            {
                base.BackColor = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Color BorderColor
        {
            get
            {
                return base.BorderColor;
            }

            set
            {
                base.BorderColor = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override BorderStyle BorderStyle
        {
            get
            {
                return base.BorderStyle;
            }

            set
            {
                base.BorderStyle = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Unit BorderWidth
        {
            get
            {
                return base.BorderWidth;
            }

            set
            {
                base.BorderWidth = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override FontInfo Font
        {
            // Only a getter is overridden, matching the base, because FontInfo is an object whose
            // members are changed individually rather than replaced.
            get
            {
                return base.Font;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Color ForeColor
        {
            get
            {
                return base.ForeColor;
            }

            set
            {
                base.ForeColor = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override bool EnableTheming
        {
            get
            {
                return base.EnableTheming;
            }

            set
            {
                base.EnableTheming = value;
            }
        }
        
        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string SkinID
        {
            get
            {
                return base.SkinID;
            }

            set
            {
                base.SkinID = value;
            }
        }
        
        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string ToolTip
        {
            get
            {
                return base.ToolTip;
            }

            set
            {
                base.ToolTip = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Unit Height
        {
            get
            {
                return base.Height;
            }

            set
            {
                base.Height = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Unit Width
        {
            get
            {
                return base.Width;
            }

            set
            {
                base.Width = value;
            }
        }

        /// <inheritdoc />
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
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

        #region Methods

        /// <inheritdoc />
        protected override void OnInit(EventArgs e)
        {
            // When markup or code gives no ID, the control is named "Blueprint"; an explicit ID is
            // left unchanged.
            if (string.IsNullOrEmpty(this.ID))
            {
                this.ID = "Blueprint";
            }

            // The base runs after the ID is set, so base initialization already sees the final ID.
            base.OnInit(e);
        }

        /// <inheritdoc />
        protected override void OnPreRender(EventArgs e)
        {
            // The base PreRender runs first, and the stylesheet registration follows it.
            base.OnPreRender(e);

            // Visible is false for a hidden control or one with a hidden parent, and in that case
            // no package is registered at all.
            if (this.Visible)
            {
                // Every visible instance registers the grid package, whatever the flags are. Each
                // Register call in this method passes the same second argument, true.
                Packages.Blueprint.Grid.Register(this, true);

                // Each flag is tested on its own, so setting RegisterAllCss and RegisterFormsCss
                // together makes both Register calls.
                if (this.RegisterAllCss)
                {
                    Packages.Blueprint.All.Register(this, true);
                }

                if (this.RegisterFormsCss)
                {
                    Packages.Blueprint.Forms.Register(this, true);
                }

                if (this.RegisterIeCss)
                {
                    Packages.Blueprint.Ie.Register(this, true);
                }

                if (this.RegisterPrintCss)
                {
                    Packages.Blueprint.Print.Register(this, true);
                }

                if (this.RegisterResetCss)
                {
                    Packages.Blueprint.Reset.Register(this, true);
                }

                if (this.RegisterTypographyCss)
                {
                    Packages.Blueprint.Typography.Register(this, true);
                }

                if (this.RegisterScreenCss)
                {
                    Packages.Blueprint.Screen.Register(this, true);
                }
            }
        }

        /// <inheritdoc />
        protected override void Render(HtmlTextWriter writer)
        {
            // VerifyRenderingInServerForm throws unless the control sits inside a server-side
            // form. The base Render then calls the RenderBeginTag and RenderEndTag overrides below
            // around the child content.
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }

        /// <inheritdoc />
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            // The three fixed classes come first and the author's CssClass comes last, for example
            // "zenteto-control zenteto-blueprint container wide".
            this.cssClasses.Add("zenteto-control");
            this.cssClasses.Add("zenteto-blueprint");
            this.cssClasses.Add("container");

            // With CssClass null or empty, the class list holds only the three fixed names.
            if (!string.IsNullOrEmpty(this.CssClass))
            {
                this.cssClasses.Add(this.CssClass.ToString());
            }

            // ToString on an array returns its type name, which is never empty, so this test
            // always passes and the opening div is always written.
            if (!string.IsNullOrEmpty(this.cssClasses.ToArray().ToString()))
            {
                // This override replaces WebControl's own begin tag, so only id and class are
                // emitted. Inline styles, Attributes entries and the hidden styling properties
                // never reach the markup. With ClientID "Blueprint" and no CssClass, the output is
                // <div id="Blueprint" class="zenteto-control zenteto-blueprint container">.
                writer.Write("<div id=\"" + this.ClientID + "\" class=\"" + string.Join(" ", this.cssClasses.ToArray()) + "\">");
            }
        }

        /// <inheritdoc />
        public override void RenderEndTag(HtmlTextWriter writer)
        {
            // This closes the div that RenderBeginTag always opens, keeping the markup balanced
            // around the child content.
            writer.Write("</div>");
        }

        #endregion
    }
}
