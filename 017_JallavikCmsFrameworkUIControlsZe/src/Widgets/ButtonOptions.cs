namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System.ComponentModel;

    using Newtonsoft.Json;

    /// <summary>
    /// Button Options
    /// </summary>
    public class ButtonOptions : WidgetPropertiesBase
    {
        /// <summary>
        /// Constructor sets defaults.
        /// </summary>
        public ButtonOptions()
        {
            // These defaults match the DefaultValue attributes, which lets serialization treat
            // them as unchanged values.
            this.Icons = null;
            this.Disabled = false;
            this.Text = true;
        }

        /// <summary>
        /// Gets or sets a value indicating whether button is disabled.
        /// </summary>
        [DefaultValue(false)]
        [JsonProperty(PropertyName = "disabled")]
        public bool Disabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether text should be displayed on button if icons present.
        /// </summary>
        [DefaultValue(true)]
        [JsonProperty(PropertyName = "text")]
        public bool Text { get; set; }

        /// <summary>
        /// Gets or sets the icons to display on the button.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "icons", NullValueHandling = NullValueHandling.Ignore)]
        public Button.ButtonIcons Icons { get; set; }

        /// <summary>
        /// Gets or sets the Label for the button.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "label")]
        public string Label { get; set; }
    }
}
