/*
 * Data holder whose snake_case names match the JSON fields for an upload bucket: location,
 * temporary keys and signed URLs.
 */
namespace Jallavik.Cms.Connector.Brightcove
{
    public class BucketModel
    {
        public string bucket { get; set; }

        public string object_key { get; set; }

        public string access_key_id { get; set; }

        public string secret_access_key { get; set; }

        public string session_token { get; set; }

        public string signed_url { get; set; }

        public string api_request_url { get; set; }
    }
}
