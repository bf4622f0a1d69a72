namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
    using Newtonsoft.Json;
    using System.ComponentModel;

    /// <summary>
    /// Each property is written into the client options as raw script through
    /// RawStringJsonConverter, not as a quoted string; null values carry DefaultValue(null).
    /// </summary>
    public class DatepickerEvents : WidgetPropertiesBase
    {
        
        /// <summary>
        /// Gets or sets A function that takes an input field and current datepicker instance and should set additional datepicker settings 
        /// necessary for display.
        /// </summary>
        [JsonProperty(PropertyName = "beforeShow")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string BeforeShow { get; set; }

        /// <summary>
        /// Gets or sets A function that takes a date as a parameter and must return an array with:
        /// - [0]: true/false indicating whether or not this date is selectable; and
        /// - [1]: a CSS class name to add to the date's cell; and 
        /// - [2]: an optional popup tooltip for this date.
        /// </summary>
        [JsonProperty(PropertyName = "beforeShowDay")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string BeforeShowDay { get; set; }

        /// <summary>
        /// Gets or sets A function taking three parameters, the year, month and datepicker instance, triggered when the datepicker's month or year changes.
        /// </summary>
        [JsonProperty(PropertyName = "onChangeMonthYear")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string OnChangeMonthYear { get; set; }

        /// <summary>
        /// Gets or sets A function triggered when the datepicker is closed, whether or not a date is selected. The function receives the 
        /// selected date as text ("" if none) and an object representing the datepicker instance as parameters. The current value of this option 
        /// is retrieved via the option() method.
        /// </summary>
        [JsonProperty(PropertyName = "onClose")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string OnClose { get; set; }

        /// <summary>
        /// Gets or sets A function triggered when the datepicker is selected. The function receives the selected date as text ("" 
        /// if none) and an object representing the datepicker instance as parameters. The current value of this option is retrieved via the option() method.
        /// </summary>
        [JsonProperty(PropertyName = "onSelect")]
        [DefaultValue(null)]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string OnSelect { get; set; }
    }
}
