/*
 * Button icon settings for JSON output. Json.NET skips the public nullable icon enums and
 * serializes the private read-only properties instead, as "primary" and "secondary".
 */
using System.ComponentModel;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.Button
{
    public class ButtonIcons : WidgetPropertiesBase
    {
        /// <summary>
        /// Private, but JsonProperty makes Json.NET serialize it; it yields null when Primary has
        /// no value, otherwise the class string from Icons.GetIconClass.
        /// </summary>
        [DefaultValue(null), JsonProperty(PropertyName = "primary")]
        string _primary { get { return Primary.HasValue ? Icons.GetIconClass(Primary) : null; } }
        [DefaultValue(null), JsonProperty(PropertyName = "secondary")]
        string _secondary { get { return Secondary.HasValue ? Icons.GetIconClass(Secondary) : null; } }

        [DefaultValue(null), JsonIgnore]
        public Icons.ThemeRollerIcons? Primary
        {
            get;
            set;
        }

        [DefaultValue(null), JsonIgnore]
        public Icons.ThemeRollerIcons? Secondary
        {
            get;
            set;
        }
    }
}
