/*
 * Full video record that takes its id from BaseModel. Its nested geo, images, link, schedule and
 * sharing objects stay null when absent. Nullable dates and duration keep a missing value apart
 * from zero, while the plain bool flags read as false when absent.
 */
using System;
using Newtonsoft.Json;

namespace Jallavik.Cms.Connector.Brightcove
{
    public class VideoModel : BaseModel    
    {
        public string name { get; set; }

        public bool complete { get; set; }

        public DateTime? created_at { get; set; }

        public string ad_keys { get; set; }

        public string clip_source_video_id { get; set; }

        /// <summary>
        /// Declared dynamic, so custom fields of any shape deserialize, as a JObject with
        /// Newtonsoft, and are only checked at run time.
        /// </summary>
        public dynamic custom_fields { get; set; }

        public string description { get; set; }

        public int? duration { get; set; }

        public string digital_master_id { get; set; }

        public string economics { get; set; }

        public string folder_id { get; set; }

        public GeoModel geo { get; set; }

        public bool has_digital_master { get; set; }

        public ImageModel images { get; set; }

        public LinkModel link { get; set; }

        public string long_description { get; set; }

        public bool offline_enabled { get; set; }

        public string original_filename { get; set; }

        public string projection { get; set; }

        public DateTime? published_at { get; set; }

        public string reference_id { get; set; }

        public ScheduleModel schedule { get; set; }

        public string state { get; set; }

        public SharingModel sharing { get; set; }

        /// <summary>
        /// Null when absent, not an empty array.
        /// </summary>
        public string[] tags { get; set; }

        public DateTime? updated_at { get; set; }

        public string in_band_metadata_track_dispatch_type { get; set; }
    }
}
