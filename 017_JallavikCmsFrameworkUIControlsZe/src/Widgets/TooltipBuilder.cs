namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;

    /// <summary>
    /// Provides convenient helper methods and properties to initialize a Tooltip object.
    /// </summary>
    public class TooltipBuilder
    {
        /// <summary>
        /// Constructor. Initializes internals to defaults.
        /// </summary>
        public TooltipBuilder()
        {
            // Every pass-through property below writes into this object, so it must exist before
            // any of them is used; Position is created by the TooltipOptions constructor for the
            // same reason.
            Options = new TooltipOptions();

            // Required by JS API
            Selector = "document";
        }

        /// <summary>
        /// String containing a jQuery selector that matches one or more elements to bind the terminating action event (such as blur) to. Defaults to document.
        /// </summary>
        public string Hide
        {
            get { return Options.Hide; }
            set { Options.Hide = value; }
        }

        /// <summary>
        /// The corner of the target that the tooltip element will be aligned with. Defaults to right center.
        /// </summary>
        /// <remarks>Valid values include right top, left top, left bottom, right bottom, center top, left center, center bottom, right center.</remarks>
        public string PositionAt
        {
            get
            {
                // Relies on Options.Position being non-null; setting Options.Position to null
                // makes these accessors throw.
                return Options.Position.At;
            }

            set
            {
                Options.Position.At = value;
            }
        }

        /// <summary>
        /// When the tooltip does not fit into the window. Defaults to flipfit.
        /// </summary>
        /// <remarks>flipfit vertically flips the tooltip if it doesn't fit vertically, else and fits it horizontally. none leaves the tooltip in place even when it does not fit.</remarks>
        public string PositionCollision
        {
            get
            {
                return Options.Position.Collision;
            }

            set
            {
                Options.Position.Collision = value;
            }
        }

        /// <summary>
        /// The corner of the tooltip element that will be aligned with the target. Defaults to left top.
        /// </summary>
        /// <remarks> Valid values include left top, right bottom, center top, left center, center bottom, right center.</remarks>
        public string PositionMy
        {
            get
            {
                return Options.Position.My;
            }

            set
            {
                Options.Position.My = value;
            }
        }

        /// <summary>
        /// The jQuery selector to which the tooltip binds.
        /// </summary>
        public string Selector { get; set; }

        /// <summary>
        /// String containing a jQuery selector that matches one or more elements to bind an event (such as focus) to that will cause the tooltip to open. Defaults to document.
        /// </summary>
        public string Show
        {
            get { return Options.Show; }
            set { Options.Show = value; }
        }

        /// <summary>
        /// Shows a title attribute or a custom html string as content.
        /// </summary>
        public string Text
        {
            get { return Options.Content; }
            set { Options.Content = value; }
        }

        /// <summary>
        /// Kept internal so callers configure the tooltip through the builder properties rather
        /// than the serialized model.
        /// </summary>
        internal TooltipOptions Options { get; set; }

        /// <summary>
        /// Returns the complete JavaScript snippet for the Tooltip
        /// </summary>
        /// <returns>JS snippet</returns>
        public string GetTooltip()
        {
            // The doubled braces emit literal braces around the options, so with no JSON this
            // still produces a valid empty object, e.g. "$jallavik(document).tooltip({});". The
            // document selector is emitted as the document object itself; any other selector
            // sits inside a single-quoted script string, so only its single quotes are escaped.
            return string.Format("$jallavik({0}).tooltip({{{1}}});",
                this.Selector == "document" ? "document" : "'" + this.Selector.Replace("'", "\\'") + "'",
                this.Options.HasJson ? this.Options.ToJsonString() : string.Empty);
        }
    }
}
