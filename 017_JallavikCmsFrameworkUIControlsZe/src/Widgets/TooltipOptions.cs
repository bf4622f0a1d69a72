namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System.ComponentModel;
    using Newtonsoft.Json;

    /// <summary>
    /// Tooltip class to model the properties to build a Tooltip
    /// </summary>
    public class TooltipOptions : WidgetPropertiesBase
    {
        /// <summary>
        /// Constructor. Initializes internals to defaults.
        /// </summary>
        public TooltipOptions()
        {
            // Created eagerly so the builder's PositionAt, PositionMy and PositionCollision
            // accessors never see a null Position.
            Position = new Position();
        }

        /// <summary>
        /// Shows a title attribute or a custom html string as content.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "content")]
        public string Content { get; set; }

        /// <summary>
        /// String containing a jQuery selector that matches one or more elements to bind the terminating action event (such as blur) to. Defaults to document.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "hide")]
        public string Hide { get; set; }

        /// <summary>
        /// Where the tooltip should be displayed in relation to the target.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "position")]
        public Position Position { get; set; }

        /// <summary>
        /// String containing a jQuery selector that matches one or more elements to bind an event (such as focus) to that will cause the tooltip to open. Defaults to document.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "show")]
        public string Show { get; set; }

        /// <summary>
        /// When enabled, the tooltip will follow the mouse on mouseover events.
        /// </summary>
        [DefaultValue(false)]
        [JsonProperty(PropertyName = "track")]
        public bool Track { get; set; }
    }
}
