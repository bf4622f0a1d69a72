/*
 * Checks whether a bucket name is free to take. It tries to list the bucket with the given
 * credentials and reads the outcome from the S3 error status.
 */
using System;
using Jallavik.Cloud.Common;

namespace Jallavik.Cloud.Amazon.Storage
{
    public class S3Validator : Validator, IValidator
    {
        string _accessKey = String.Empty;
        string _secretKey = String.Empty;
        string _bucketName = String.Empty;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="BucketName"></param>
        /// <param name="AccessKey"></param>
        /// <param name="SecretKey"></param>
        public S3Validator(string BucketName, string AccessKey, string SecretKey)
        {
            _bucketName = BucketName;
            _accessKey = AccessKey;
            _secretKey = SecretKey;
        }

        /// <summary>
        /// Validates that the supplied bucket name is still available
        /// </summary>
        /// <returns></returns>
        public ValidationResult Validate()
        {
            ValidationResult result = new ValidationResult();
            try
            {
                S3Manager s3Manager = new S3Manager(_accessKey, _secretKey);
                s3Manager.ListObjects(_bucketName);
                // A successful listing means the bucket exists and is readable with these keys, so
                // the name counts as taken.
                result.IsValid = false;
                result.Message = "Bucket Already Exists";
            }
            catch (global::Amazon.S3.AmazonS3Exception s3Exception)
            {
                switch (s3Exception.StatusCode)
                {
                    //The bucket doesn't exist, so the name is available
                    case System.Net.HttpStatusCode.NotFound:
                        // NotFound means no bucket has this name, so it can be created.
                        result.IsValid = true;
                        break;
                    // Forbidden means the bucket exists but these credentials cannot list it.
                    case System.Net.HttpStatusCode.Forbidden:
                        result.IsValid = false;
                        result.Message = "Bucket name is Forbidden";
                        break;
                    // Any other status leaves IsValid false with no Message. Exceptions other than
                    // AmazonS3Exception propagate to the caller.
                    default:
                        break;
                }
            }
            return result;
        }
    }
}
