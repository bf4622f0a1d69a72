using System.Linq;
using Newtonsoft.Json;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Client events specific to the Tabs control.
    /// </summary>
    public class TabsEvents : WidgetPropertiesBase
    {
        /// <summary>
        /// Sets or gets the event that is triggered when the tabs are initially created.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "create")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Create
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the event that is triggered when a tab is clicked.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "beforeActivate")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Select
        {
            // Select is emitted as "beforeActivate". Tabs sets it at Init to keep the hidden field
            // in sync, so replacing it stops the selection from posting back.
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the event that is triggered after a panel is loaded.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "load")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Load
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the event that is triggered when a panel is shown.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "show")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Show
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the event that is triggered when a tab is added - occurs after the tab has been added to the DOM.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "add")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Add
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the event that is triggered when a tab is removed - occurs after the tab has been removed from the DOM.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "remove")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Remove
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the event that is triggered when a tab is enabled - occurs after the tab has been enabled and the active attribute is set.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "enable")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Enable
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the event that is triggered when a tab is disabled - occurs after the tab has been disabled and the active attribute is removed.
        /// </summary>
        [DefaultValue(null)]
        [JsonProperty(PropertyName = "disable")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        public string Disable
        {
            get;
            set;
        }
    }
}
