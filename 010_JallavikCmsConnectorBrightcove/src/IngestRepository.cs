/*
 * Exposes two Brightcove ingest API calls, one to start an ingest request for a video and one to
 * fetch upload URLs for a file, as blocking methods built on the base repository's async GET and
 * POST helpers.
 */
using System;
using System.Threading.Tasks;
using System.Net.Http;

namespace Jallavik.Cms.Connector.Brightcove {
    public class IngestRepository : CmsRepository {

        public IngestRepository(string clientId, string clientSecret, string accountId) : base(clientId, clientSecret, accountId) { }

        public override string BaseUrl {
            get {
                // The doubled braces leave a literal {0} placeholder in the returned URL instead
                // of interpolating a value.
                return $"https://ingest.api.brightcove.com/v1/accounts/{{0}}/";
            }
        }

        public BaseModel DynamicIngest(VideoUploadModel video, string id) {
            var task = Task<BaseModel>.Run(async () => {
                var path = $"videos/{id}/ingest-requests";
                var result = await POST<BaseModel, VideoUploadModel>(path, video);
                return result;
            });

            // Blocks until the thread-pool task finishes; any failure surfaces wrapped in an
            // AggregateException.
            return task.Result;
        }

        public BucketModel GetS3Bucket(string videoId, string fileName) {
            var task = Task<BucketModel>.Run(async () => {
                // The file name is inserted into the path as given, without escaping.
                var path = $"videos/{videoId}/upload-urls/{fileName}";
                var result = await GET<BucketModel>(path);
                return result;
            });

            return task.Result;
        }
    }
}
