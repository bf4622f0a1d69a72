using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Progressbar control Options class.
    /// </summary>
    public class ProgressbarOptions : WidgetPropertiesBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProgressbarOptions"/> class with default values.
        /// </summary>
        public ProgressbarOptions()
        {
            this.Disabled = false;
        }

        /// <summary>
        /// disabled - If set to true, the progressbar will appear disabled and will not respond to UI interaction. 
        /// </summary>
        [JsonProperty(PropertyName = "disabled")]
        [DefaultValue(false)]
        public bool Disabled
        {
            get;
            set;
        }

        /// <summary>
        /// value - The current value of the progressbar, between 0 and 100.
        /// </summary>
        [JsonProperty(PropertyName = "value")]
        [DefaultValue(0)]
        public int Value
        {
            get;
            set;
        }
    }
}
