using System;
using System.ComponentModel;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using ZenteTo = Jallavik.Cms.Framework.UI.Controls.ZenteTo;

    /// <summary>
    /// Base class for tooltip widgets.
    /// </summary>
    [DefaultProperty("Text")]
    [ParseChildren(true, "Text")]
    public abstract class TooltipBase : InitializingWidgetBase, INamingContainer
    {
        /// <summary>
        /// Gets or sets the tooltip builder utility.
        /// </summary>
        protected TooltipBuilder Builder { get; set; }

        /// <summary>
        /// Initializes a new instance of the TooltipBase class.
        /// </summary>
        public TooltipBase()
        {
            // Every tooltip property reads and writes through Builder, so it must exist before the
            // parser assigns markup attributes; replacing it later drops values already set.
            Builder = new TooltipBuilder();
        }

        /// <summary>
        /// Gets or sets the jQuery hide effect to use
        /// </summary>
        [Description("The jQuery hide effect to use")]
        public string Hide
        {
            get { return Builder.Hide; }
            set { Builder.Hide = value; }
        }

        /// <summary>
        /// Gets or sets the jQuery position value of where on the anchor to align the tooltip against (left|right|center top|bottom|center).
        /// </summary>
        [Description("The jQuery position value of where on the anchor to align the tooltip against (left|right|center top|bottom|center)")]
        public string PositionAt
        {
            get { return Builder.PositionAt; }
            set { Builder.PositionAt = value; }
        }

        /// <summary>
        /// Gets or sets the Alternative placement of tooltip if it overflows its container. This is any combination of 1 or 2 instances of flip, fit, flipfit and none.
        /// </summary>
        [Description("Alternative placement of tooltip if it overflows its container. This is any combination of 1 or 2 instances of flip, fit, flipfit and none")]
        [DefaultValue("flip")]
        public string PositionCollision
        {
            // DefaultValue only guides the designer and markup persistence; the runtime value
            // comes from Builder.
            get { return Builder.PositionCollision; }
            set { Builder.PositionCollision = value; }
        }

        /// <summary>
        /// Gets or sets the jQuery position value of which side of the tooltip to align to its anchor (left|right|center top|bottom|center)
        /// </summary>
        [Description("The jQuery position value of which side of the tooltip to align to its anchor (left|right|center top|bottom|center)")]
        public string PositionMy
        {
            get { return Builder.PositionMy; }
            set { Builder.PositionMy = value; }
        }

        /// <summary>
        /// Gets or sets the jQuery show effect to use
        /// </summary>
        [Description("The jQuery show effect to use")]
        public string Show
        {
            get { return Builder.Show; }
            set { Builder.Show = value; }
        }

        /// <summary>
        /// Gets or sets the content of the tooltip.
        /// </summary>
        [Description("The content of the tooltip.")]
        [PersistenceMode(PersistenceMode.InnerDefaultProperty)]
        public string Text
        {
            // ParseChildren names Text as the default property, so content between the control's
            // tags is assigned here.
            get { return Builder.Text; }
            set { Builder.Text = value; }
        }

        /// <inheritdoc cref="System.Web.UI.Control" />
        protected override void Render(HtmlTextWriter writer)
        {
            // Throws unless the tooltip sits inside a server-side form, and it is checked before
            // base.Render so no markup is written first.
            Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }

        /// <inheritdoc cref="System.Web.UI.Control" />
        protected override void OnPreRender(EventArgs e)
        {
            // Visible is false when any parent is hidden, so a hidden tooltip adds no script
            // package to the page.
            if (Visible)
            {
                (Packages.jQuery.jQueryUI.Tooltip as AggregatableComponent).Register(this, true);
            }
            base.OnPreRender(e);
        }
    }
}
