using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Autocomplete control Options class.
    /// </summary>
    public class AutocompleteOptions : WidgetPropertiesBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AutocompleteOptions"/> class with default values.
        /// </summary>
        public AutocompleteOptions()
        {
            this.Disabled = false;
            // MinLength starts at 1, so a search runs only after at least one character is typed.
            this.MinLength = 1;
        }

        /// <summary>
        /// disabled - If set to true, the autocomplete will appear disabled and will not respond to UI 
        ///            interaction. 
        /// </summary>
        [JsonProperty(PropertyName = "disabled")]
        [DefaultValue(false)]
        public bool Disabled
        {
            get;
            set;
        }

        /// <summary>
        /// appendTo - Which element the menu should be appended to.
        /// </summary>
        [JsonProperty(PropertyName = "appendTo")]
        [DefaultValue(null)]
        public string AppendTo
        {
            get;
            set;
        }

        /// <summary>
        /// delay - he delay in milliseconds between when a keystroke occurs and when a search is performed. 
        ///         A zero-delay makes sense for local data (more responsive), but can produce a lot of load 
        ///         for remote data, while being less responsive.
        /// </summary>
        [JsonProperty(PropertyName = "delay")]
        [DefaultValue(null)]
        public int Delay
        {
            get;
            set;
        }

        /// <summary>
        /// minLength - The minimum number of characters a user must type before a search is performed. Zero is
        ///             useful for local data with just a few items, but a higher value should be used when a 
        ///             single character search could match a few thousand items.
        /// </summary>
        [JsonProperty(PropertyName = "minLength")]
        [DefaultValue(1)]
        public int MinLength
        {
            get;
            set;
        }

        /// <summary>
        /// source - The data to use. Can be local (an array of strings or objects), or remote (a URL as 
        ///          string).
        /// </summary>
        [JsonProperty(PropertyName = "source")]
        [JsonConverter(typeof(RawStringJsonConverter))]
        [DefaultValue(null)]
        public string Source
        {
            get;
            set;
        }
    }
}
