using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Progressbar control Events class.
    /// </summary>
    public class ProgressbarEvents : WidgetPropertiesBase
    {
        /// <summary>
        /// create - This event is triggered when the progressbar is created.
        /// </summary>
        [JsonProperty(PropertyName = "create")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Create
        {
            get;
            set;
        }

        /// <summary>
        /// change - This event is triggered when the progressbar's value has changed.
        /// </summary>
        [JsonProperty(PropertyName = "change")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Change
        {
            get;
            set;
        }

        /// <summary>
        /// complete - This event is triggered when the progressbar's value becomes 100.
        /// </summary>
        [JsonProperty(PropertyName = "complete")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Complete
        {
            get;
            set;
        }
    }
}
