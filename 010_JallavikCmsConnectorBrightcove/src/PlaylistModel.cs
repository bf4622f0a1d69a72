/*
 * Playlist data that takes its id from BaseModel and lists member videos in video_ids as strings.
 * Its timestamps are nullable, so missing dates stay null.
 */
using System;
using Newtonsoft.Json;

namespace Jallavik.Cms.Connector.Brightcove
{
    public class PlaylistModel : BaseModel
                                 
    {
        public string account_id { get; set; }

        public DateTime? created_at { get; set; }

        public string description { get; set; }

        /// <summary>
        /// A plain bool, so it reads as false when absent.
        /// </summary>
        public bool favorite { get; set; }

        public string name { get; set; }

        public string reference_id { get; set; }

        public string type { get; set; }

        public DateTime? updated_at { get; set; }

        public string[] video_ids { get; set; }

        public string search { get; set; }

    }
}
