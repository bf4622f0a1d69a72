/*
 * Carries one page of an object listing in the program's own types. S3Manager's ListObjects fills
 * it from the SDK response and sets only some of its properties.
 */
using System.Collections.Generic;
using System.IO;
using System.Net;

namespace Jallavik.Cloud.Amazon.Storage
{
    /// <summary>
    ///  Class describing results returned from S3 Object details
    /// </summary>
    public class S3ObjectResponse
    {
        public string Delimiter
        {
            get;
            set;
        }

        /// <summary>
        /// True when S3 held more matching keys than this page returned.
        /// </summary>
        public bool IsTruncated
        {
            get;
            set;
        }

        public string MaxKeys
        {
            get;
            set;
        }

        public string Name
        {
            get;
            set;
        }

        public string NextMarker
        {
            get;
            set;
        }

        public string Prefix
        {
            get;
            set;
        }
        /// <summary>
        /// Null, not empty, when the listing matched no keys, so check for null before counting.
        /// </summary>
        public List<S3Object> S3Objects
        {
            get;
            set;
        }

        public string AmazonId2
        {
            get;
            set;
        }

        public virtual WebHeaderCollection Headers
        {
            get;
            set;
        }

        public string RequestId
        {
            get;
            set;
        }

        public Stream ResponseStream
        {
            get;
            set;
        }

        public string ResponseXml
        {
            get;
            set;
        }
    }
}
