/*
 * Ingest request body: master gives a source URL or asks to reuse the archived master, and profile
 * is a plain string.
 */
#region

using System;
using Newtonsoft.Json;

#endregion

namespace Jallavik.Cms.Connector.Brightcove
{
    #region using

    #endregion

    public class MasterModel
    {
        public string url { get; set; }

        public bool use_archived_master { get; set; }
    }


    [Serializable()]
    public class VideoUploadModel
    {
        public MasterModel master { get; set; }

        public string profile { get; set; }

        /// <summary>
        /// The attribute supplies the hyphenated JSON key, which no C# identifier can contain.
        /// </summary>
        [JsonProperty("capture-images")]
        public bool capture_images { get; set; }
    }
}
