/*
 * Holds one object from a bucket listing. S3Manager's conversion fills only BucketName, ETag, Key,
 * LastModified and Owner, so Size stays 0 and StorageClass stays null.
 */
namespace Jallavik.Cloud.Amazon.Storage
{
    /// <summary>
    ///  Class describing results returned from S3 Object details
    /// </summary>
    public class S3Object
    {
        public string BucketName
        {
            get; set;
        }

        public string ETag
        {
            get; set;
        }

        public string Key
        {
            get; set;
        }

        /// <summary>
        /// Kept as the text the SDK supplies, not as a DateTime.
        /// </summary>
        public string LastModified
        {
            get; set;
        }

        public Owner Owner
        {
            get; set;       
        }

        public long Size
        {
            get; set;
        }

        public string StorageClass
        {
            get; set;
        }
    }
}
