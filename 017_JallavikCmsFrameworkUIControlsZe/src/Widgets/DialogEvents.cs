/*
 * Holds the client-side event handlers passed to the jQuery UI dialog, each as JavaScript function
 * text under the event name in its JsonProperty attribute. Every handler defaults to null.
 * DialogBase rewrites Create at PreRender and serializes the whole object into the dialog call
 * when HasJson is true.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System.ComponentModel;
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
    using Newtonsoft.Json;

    /// <summary>
    /// Each value is function text such as function(event, ui){...}, serialized with
    /// RawStringJsonConverter.
    /// </summary>
    public class DialogEvents : WidgetPropertiesBase
    {
        /// <summary>
        /// For a visible dialog, DialogBase always replaces this at PreRender. It wraps the
        /// generated z-index and help-link code and keeps the body of any user function after that
        /// code.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "create")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Create { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "beforeClose")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string BeforeClose { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "open")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Open { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "focus")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Focus { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "dragStart")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string DragStart { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "drag")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Drag { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "dragStop")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string DragStop { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "resizeStart")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string ResizeStart { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "resize")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Resize { get; set; }

        [DefaultValue(null)]
        [JsonProperty(PropertyName = "resizeStop")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string ResizeStop { get; set; }

        /// <summary>
        /// Like the other handlers, it is serialized under the jQuery UI event name given in its
        /// JsonProperty attribute.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "close")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Close { get; set; }
    }
}
