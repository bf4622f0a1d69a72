namespace Jallavik.Cloud.Amazon.Storage
{
    /// <summary>
    ///  Class describing results returned from S3 Owner details
    /// </summary>
    public class Owner
    {
        /// <summary>
        /// Name the service reports for the owner; may be null.
        /// </summary>
        public string DisplayName
        {
            get;
            set;
        }

        /// <summary>
        /// Canonical owner identifier from the service.
        /// </summary>
        public string Id
        {
            get;
            set;
        }
    }
}
