using System;
using Newtonsoft.Json;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Options for Tabs controls.
    /// </summary>
    public class TabsOptions : WidgetPropertiesBase
    {
        /// <summary>
        /// Constructor for the options.
        /// </summary>
        public TabsOptions()
        {
            // Cache and Collapsible default to false, the same as their DefaultValue, so they are
            // emitted only when true.
            Cache = false;
            Collapsible = false;
        }

        /// <summary>
        /// Sets or gets a comma-separated list of indexes that are disabled by default.
        /// </summary>
        [JsonProperty(PropertyName = "disabled")]
        [DefaultValue(null)]
        public string Disabled
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets options to be passed to $.ajax when making an ajax request for remote content
        /// </summary>
        [JsonProperty(PropertyName = "ajaxOptions")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string AjaxOptions
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets a Boolean flag that indicates whether a tab should load its content only once or every time it is selected.
        /// </summary>
        [JsonProperty(PropertyName = "cache")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(false)]
        public bool Cache
        {
            get;
            set;
        }

        /// <summary>
        /// Returns a Boolean flag indicating whether or not a tab may be collapsed 
        /// </summary>
        [JsonProperty(PropertyName = "collapsible")]
        [DefaultValue(false)]
        public bool Collapsible
        {
            get;
            set;
        }

        /// <summary>
        /// Returns a Jallavik.Cms.Framework.UI.Controls.ZenteTo.TabsOptionsCookie specifying cookie-based activation for the tabs.
        /// </summary>
        [JsonProperty(PropertyName = "cookie")]
        [DefaultValue(null)]
        public TabsOptionsCookie Cookie
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets a string specifying the event under which the tab should activate the tab panel.
        /// </summary>
        [JsonProperty(PropertyName = "event")]
        [DefaultValue(null)]
        public string Event
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets while using this value, the tab panel will be initially hidden, it will be animated when shown and hidden. You can specify duration, easing, or both. 
        /// </summary>
        [JsonProperty(PropertyName = "fx")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Fx
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets a template string for the div that is used when creating tabs. The string must contain the "#{href}" and "#{label}" placeholders, which will get replaced by the url and title, respectively, of the created tab. A couple other placeholders are also supported, see further down.
        /// </summary>
        [JsonProperty(PropertyName = "panelTemplate")]
        [DefaultValue(null)]
        public string PanelTemplate
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the index of the tab that is initially active.
        /// </summary>
        [JsonProperty(PropertyName = "active")]
        [DefaultValue(null)]
        public int Selected
        {
            // Selected is an int with DefaultValue(null), which never equals an int, so "active"
            // is always written, including 0.
            get;
            set;
        }

        /// <summary>
        /// Sets or gets a string that defines the spinner for loading tabs.
        /// </summary>
        [JsonProperty(PropertyName = "spinner")]
        [DefaultValue(null)]
        public string Spinner
        {
            get;
            set;
        }


        /// <summary>
        /// Sets or gets a string representing the template to use for the tab (with the placeholders: #{href} and #{label}).
        /// </summary>
        [JsonProperty(PropertyName = "tabTemplate")]
        [DefaultValue(null)]
        public string TabTemplate
        {
            get;
            set;
        }
    }
}
