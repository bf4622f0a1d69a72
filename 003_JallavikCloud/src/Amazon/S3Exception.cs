/*
 * Converts an AmazonS3Exception into a plain Exception and never returns normally. Credential
 * error codes get a message asking the user to check their credentials; any other code gets a
 * message with the code and text.
 */
using System ;
using Amazon.S3 ;

namespace Jallavik.Cloud.Amazon
{
    /// <summary>
    /// Helper to turn S3 client exceptions into readable errors.
    /// </summary>
    internal static class S3Exception
    {
        internal static void Throw(AmazonS3Exception amazonS3Exception)
        {
            if (amazonS3Exception.ErrorCode != null)
            {
                if (amazonS3Exception.ErrorCode.Equals("InvalidAccessKeyId") || amazonS3Exception.ErrorCode.Equals("InvalidSecurity"))
                {
                    throw new Exception("Please check the provided AWS Credentials.\nIf you haven't signed up for Amazon S3, please visit http://aws.amazon.com/s3");
                }
            }
            // Also reached when ErrorCode is null; string.Format then leaves the number blank.
            throw new Exception(string.Format("An Error, number {0}, occurred when creating a bucket with the message '{1}", amazonS3Exception.ErrorCode, amazonS3Exception.Message));
        }
    }
}
