using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Base class for client side widget configurations/options.
    /// </summary>
    public class WidgetPropertiesBase
    {

        /// <summary>
        /// Flag indicating whether or not there is any JSON data in the ToJson string.
        /// </summary>
        [JsonIgnore]
        public bool HasJson
        {
            get
            {
                // "{}" has length 2, so any property written to the JSON makes HasJson true.
                if (this.ToJson().Length > 2)
                {
                    return true;
                }

                return false;
            }
        }

        private string json;

        /// <summary>
        /// Converts values on this object to a JSON string.
        /// </summary>
        /// <returns>A JSON representation of the values on this object.</returns>
        public string ToJson()
        {
            // The JSON is cached on first use. Properties changed afterwards are not reflected.
            if (string.IsNullOrEmpty(json))
            {
                json = JsonConvert.SerializeObject(this, Formatting.None, new JsonSerializerSettings { DefaultValueHandling = DefaultValueHandling.Ignore });
            }

            return json;
        }
        
        /// <summary>
        /// Converts values on this object to a JSON string, and strips off the enclosing { } curly braces
        /// </summary>
        /// <returns>A JSON string (without curly braces) of the values on this object.</returns>
        public string ToJsonString()
        {
            // This assumes ToJson returned an object literal of at least two characters.
            return this.ToJson().Substring(1, this.ToJson().Length - 2);
        }
    }
}
