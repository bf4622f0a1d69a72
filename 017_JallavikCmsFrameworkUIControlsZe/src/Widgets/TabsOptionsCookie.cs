using System;
using Newtonsoft.Json;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Tab control cookie options.
    /// </summary>
    public class TabsOptionsCookie
    {
        /// <summary>
        /// Constructor for creating this object.
        /// </summary>
        public TabsOptionsCookie()
        {
            // Raw defaults to true, which matches DefaultValue(true), so it is left out of the
            // JSON unless it is set to false.
            Raw = true;
        }

        /// <summary>
        /// Sets or gets the name of the the cookie.
        /// </summary>
        [JsonProperty(PropertyName = "name")]
        [Browsable(false)]
        [DefaultValue(null)]
        public string Name
        {
            // Name is filled in with the tabs' ClientID at PreRender, so any value set earlier is
            // overwritten.
            get;
            set;
        }

        /// <summary>
        /// Sets or gets a Boolean indicating whether or not the cookie is raw.
        /// </summary>
        [JsonProperty(PropertyName = "raw")]
        [DefaultValue(true)]
        public bool Raw
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the expiration of the cookie, in days.
        /// </summary>
        [JsonProperty(PropertyName = "expires")]
        [DefaultValue(0)]
        public int Expires
        {
            // With DefaultValueHandling.Ignore, 0 is never written out, so the plugin's own expiry
            // applies.
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the path for the cookie.
        /// </summary>
        [JsonProperty(PropertyName = "path")]
        [DefaultValue(null)]
        public string Path
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets the domain for the cookie.
        /// </summary>
        [JsonProperty(PropertyName = "domain")]
        [DefaultValue(null)]
        public string Domain
        {
            get;
            set;
        }

        /// <summary>
        /// Sets or gets a Boolean value to let the server know that the cookie should only be over ssl/https.
        /// </summary>
        [JsonProperty(PropertyName = "secure")]
        [DefaultValue(false)]
        public bool Secure
        {
            get;
            set;
        }
    }
}
