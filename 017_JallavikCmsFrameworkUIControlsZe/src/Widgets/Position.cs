using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Model for the jQuery UI Plugin position option.
    /// </summary>
    public class Position
    {
        /// <summary>
        /// Options for "at". Format: "horizontalOffset verticalOffset new-position-x new-position-y"
        /// </summary>
        [JsonProperty("at")]
        public string At { get; set; }

        /// <summary>
        /// Options for "collision". Format: "position-x position-y"
        /// </summary>
        [JsonProperty("collision")]
        public string Collision { get; set; }

        /// <summary>
        /// Options for "my". Format: "horizontalOffset verticalOffset default-position-x default-position-y"
        /// </summary>
        [JsonProperty("my")]
        public string My { get; set; }
    }
}
