/*
 * Wraps a video REST API on top of the base class's GET, POST, PATCH and DELETE helpers: each
 * method builds a relative path with an optional query string, runs the async call on the thread
 * pool and blocks on its Result. Listing and searching issue two requests, a separate Count call
 * to fill the total out-parameter and the page request itself. Upload chains several steps in a
 * fixed order: create the video record, obtain an S3 bucket and temporary keys for it from
 * IngestRepository, stream the file into S3, then ask for ingestion of the uploaded object. Upload
 * returns null if creation, bucket lookup or the S3 transfer fails.
 */
using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;
using Amazon;
using Amazon.CognitoIdentity.Model;
using Amazon.Runtime;
using Amazon.S3;
using Amazon.S3.Transfer;

namespace Jallavik.Cms.Connector.Brightcove
{
    public class VideoRepository : CmsRepository
    {
        public VideoRepository(string clientId, string clientSecret, string accountId) : base(clientId, clientSecret, accountId)
        {
        }

        /// <summary>
        /// Builds session credentials from the temporary keys, then streams sourceData to
        /// bucketName/object_key in us-east-1 through TransferUtility, disposing both clients
        /// afterwards. Any exception is caught and reported only as false, so the cause is not
        /// visible to the caller.
        /// </summary>
        private bool AmazoneS3Upload
            (string access_key_id, string secret_access_key, string session_token, string bucketName, string object_key, Stream sourceData)
        {
            try
            {
                Credentials credentials = new Credentials();

                credentials.AccessKeyId = access_key_id;
                credentials.SecretKey = secret_access_key;
                credentials.SessionToken = session_token;

                AmazonS3Config config = new AmazonS3Config
                {
                    ServiceURL = "s3.amazonaws.com",
                    RegionEndpoint = RegionEndpoint.USEast1
                };

                using (IAmazonS3 s3Client = new AmazonS3Client(credentials, config))
                using (TransferUtility transferClient = new TransferUtility(s3Client))
                {
                    var request = new TransferUtilityUploadRequest
                    {
                        BucketName = bucketName,
                        Key = object_key,
                        InputStream = sourceData
                    };
                    transferClient.Upload(request);
                }

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Lists videos with the most recently updated first. The sort parameter is always added,
        /// so the path always carries a query string.
        /// </summary>
        public List<VideoModel> GetAll(int pageNo, int pageSize, out int total)
        {
            List<string> parameters = new List<string>();

            parameters.Add("sort=-updated_at");

            if (pageSize > 0)
            {
                parameters.Add(string.Format("limit={0}", pageSize));
            }

            if (pageNo > 0)
            {
                // Pages are 1-based: pageNo 3 with pageSize 20 gives offset=40. With pageSize 0
                // the offset is always 0.
                parameters.Add(string.Format("offset={0}", pageSize * (pageNo - 1)));
            }

            var path = string.Format("videos{0}", parameters.Count > 0 ? string.Format("?{0}", string.Join("&", parameters.ToArray())) : string.Empty);

            // Empty arguments add neither q nor sort, so the total counts every video, independent
            // of paging.
            CountModel model = this.Count(string.Empty, string.Empty, string.Empty, string.Empty);

            total = model != null && model.count != null ? (int)model.count : 0;

            Task<List<VideoModel>> task = Task.Run(async () =>
            {
                return await this.GET<List<VideoModel>>(path);
            });

            // Running the await on the thread pool lets this synchronous wrapper block without
            // resuming on the caller's context; failures surface as an AggregateException from
            // Result.
            return task.Result;
        }

        /// <summary>
        /// Filters through AddSearchTerm, so a searchType other than "1" to "4" ignores the term
        /// and returns an unfiltered page. sortOrder is read only when searchSort is set and must
        /// then be non-null.
        /// </summary>
        public List<VideoModel> Search(string term, string searchType, string searchSort, string sortOrder, int pageNo, int pageSize, out int total)
        {
            List<string> parameters = new List<string>();

            AddSearchTerm(parameters, term, searchType);

            if (!string.IsNullOrEmpty(searchSort))
            {
                // A case-insensitive "desc" prefixes a minus for descending order: searchSort
                // "name" with sortOrder "DESC" gives sort=-name.
                parameters.Add(string.Format("sort={0}", string.Format("{0}{1}", sortOrder.Equals("desc", System.StringComparison.OrdinalIgnoreCase) ? "-" : "", searchSort)));
            }

            if (pageSize > 0)
            {
                parameters.Add(string.Format("limit={0}", pageSize));
            }

            if (pageNo > 0)
            {
                parameters.Add(string.Format("offset={0}", pageSize * (pageNo - 1)));
            }

            string path = string.Format("videos{0}", parameters.Count > 0 ? string.Format("?{0}", string.Join("&", parameters.ToArray())) : string.Empty);

            // The count gets the same term and type as the page, so total reflects the filtered
            // set rather than the page size.
            var model = this.Count(term, searchType, searchSort, sortOrder);

            total = model != null && model.count != null ? (int)model.count : 0;

            Task<List<VideoModel>> task = Task.Run(async () =>
                {
                    return await this.GET<List<VideoModel>>(path);
                });

            return task.Result;
        }

        public VideoModel Read(long videoID)
        {
            string path = string.Format("videos/{0}", videoID);

            Task<VideoModel> task = Task.Run(async () =>
                {
                    return await this.GET<VideoModel>(path);
                });

            return task.Result;
        }

        /// <summary>
        /// Uses the same filter rules as Search against the counts endpoint; the sort parameter
        /// does not change the count but is still sent.
        /// </summary>
        public CountModel Count(string term, string searchType, string searchSort, string sortOrder)
        {
            List<string> parameters = new List<string>();

            AddSearchTerm(parameters, term, searchType);

            if (!string.IsNullOrEmpty(searchSort))
            {
                parameters.Add(string.Format("sort={0}", string.Format("{0}{1}", sortOrder.Equals("desc", System.StringComparison.OrdinalIgnoreCase) ? "-" : "", searchSort)));
            }

            var path = string.Format("counts/videos{0}", parameters.Count > 0 ? string.Format("?{0}", string.Join("&", parameters.ToArray())) : string.Empty);

            Task<CountModel> task = Task.Run(async () =>
                {
                    return await this.GET<CountModel>(path);
                });

            return task.Result;
        }

        /// <summary>
        /// Adds the query of a search for term (escaped as one value) in the field searchType
        /// names; Search and Count send the same one.
        /// </summary>
        private static void AddSearchTerm(List<string> parameters, string term, string searchType)
        {
            // A null or empty term adds nothing, and so does an unmatched searchType, leaving the
            // query unfiltered.
            if (!string.IsNullOrEmpty(term))
            {
                switch (searchType)
                {
                    case "1":
                        // The term is percent-encoded, so "my clip" becomes q=name:my%20clip.
                        parameters.Add(string.Format("q=name:{0}", System.Uri.EscapeDataString(term)));
                        break;

                    case "2":
                        parameters.Add(string.Format("q=custom_fields:{0}", System.Uri.EscapeDataString(term)));
                        break;

                    case "3":
                        parameters.Add(string.Format("q=reference_id:{0}", System.Uri.EscapeDataString(term)));
                        break;

                    case "4":
                        parameters.Add(string.Format("q=tags:{0}", System.Uri.EscapeDataString(term)));
                        break;
                }
            }
        }

        /// <summary>
        /// The returned record's id is what Upload uses to request the bucket and the ingestion.
        /// </summary>
        public VideoModel Create(VideoCreateModel video)
        {
            Task<VideoModel> task = Task.Run(async () =>
            {
                return await this.POST<VideoModel, VideoCreateModel>("videos", video);
            });

            return task.Result;
        }

        /// <summary>
        /// Sends the create model as a PATCH to videos/{id}, reusing the model type Create posts.
        /// </summary>
        public VideoModel Update(VideoCreateModel video, string id)
        {
            var path = string.Format("videos/{0}", id);

            Task<VideoModel> task = Task.Run(async () =>
            {
                return await this.PATCH<VideoModel, VideoCreateModel>(path, video);
            });

            return task.Result;
        }

        /// <summary>
        /// The steps must run in this order, because the bucket and the ingestion both depend on
        /// the new video's id. A failure after Create leaves the created record in place.
        /// </summary>
        public BaseModel Upload(VideoCreateModel video, string fileName, Stream fileData)
        {
            var newVideo = Create(video);

            if (newVideo == null)
            {
                return null;
            }

            // Uses the same account credentials as this repository.
            IngestRepository ingestRepo = new IngestRepository(ClientId, ClientSecret, AccountId);

            // Supplies the temporary keys, the bucket and object key for the S3 upload, and the
            // api_request_url that the ingestion later points to.
            BucketModel result = ingestRepo.GetS3Bucket(newVideo.id, fileName);

            if (result == null)
            {
                return null;
            }

            if (!AmazoneS3Upload(result.access_key_id, result.secret_access_key, result.session_token, result.bucket, result.object_key, fileData))
            {
                return null;
            }

            // Asks for ingestion from the uploaded object's URL with the "high-resolution" profile
            // and image capture on.
            VideoUploadModel uploadModel = new VideoUploadModel
            {
                master = new MasterModel
                {
                    url = result.api_request_url,
                },
                profile = "high-resolution",
                capture_images = true
            };

            return ingestRepo.DynamicIngest(uploadModel, newVideo.id);
        }

        /// <summary>
        /// Returns whatever the base DELETE reports for videos/{id}.
        /// </summary>
        public bool Delete(long videoID)
        {
            var path = string.Format("videos/{0}", videoID);

            Task<bool> task = Task.Run(async () =>
            {
                return await this.DELETE(path);
            });

            return task.Result;
        }
    }
}
