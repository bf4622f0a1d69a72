/*
 * Token request result, filled from the JSON response or, on failure, holding only error.
 */
#region

using Newtonsoft.Json;

#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    #region using

    #endregion

    public class TokenModel
    {
        public string access_token { get; set; }

        public string token_type { get; set; }

        public int? expires_in { get; set; }

        public string userName { get; set; }

        /// <summary>
        /// The attribute is needed because C# names cannot start with a dot; both values stay raw
        /// strings.
        /// </summary>
        [JsonProperty(PropertyName=".issued")]
        public string issued { get; set; }

        [JsonProperty(PropertyName=".expires")]
        public string expires { get; set; }

        public string error { get; set; }
        public string error_description { get; set; }
    }
}
