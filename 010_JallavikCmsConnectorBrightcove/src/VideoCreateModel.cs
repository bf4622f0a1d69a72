/*
 * Minimal set of fields sent to create a video: name, description, reference id and tags.
 */
using Newtonsoft.Json;

namespace Jallavik.Cms.Connector.Brightcove
{
    public class VideoCreateModel
    {
        public string name { get; set; }

        public string description { get; set; }

        public string reference_id { get; set; }

        public string[] tags { get; set; }
    }
}
