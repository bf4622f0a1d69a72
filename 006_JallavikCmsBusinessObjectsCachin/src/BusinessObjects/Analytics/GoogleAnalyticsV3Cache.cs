using System;

using Jallavik.Cms.Analytics;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Caching.BusinessObjects.Analytics
{
    /// <summary>
    /// Class that provides access to all Google Analytics functionality. 
    /// </summary>
    /// <excludeForJallavikDocs />
    public class GoogleAnalyticsV3Cache : CacheService<IGoogleAnalyticsV3Manager>, IGoogleAnalyticsV3Manager
    {
        #region Constructors
        /// <summary>
        /// default constructor
        /// </summary>
        public GoogleAnalyticsV3Cache()
        {
        }

        /// <summary>
        /// One parameter constructor that initializes the cache lifetime for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        public GoogleAnalyticsV3Cache(Int32 cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Two parameter constructor that initializes the cache lifetime and expiration method for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        /// <param name="expirationType">
        /// Should object's expiration period be extended only when it's been accessed, or regardless?
        /// </param>
        public GoogleAnalyticsV3Cache(Int32 cacheSeconds, Int32 expirationType)
            : base(cacheSeconds, expirationType)
        {
        }
        #endregion Constructors

        #region IAnalyticsManager implementation
        /// <summary>
        /// Retrieve the user account value from the configuration
        /// </summary>
        /// <returns>The user account value string</returns>
        public string GetUserAccount()
        {
            // Every getter goes to the service on each call; nothing in this class is cached.
            return Service.GetUserAccount();
        }

        /// <summary>
        /// retrieve the profile id from the configuration
        /// </summary>
        /// <returns>profile id</returns>
        public int GetProfileId()
        {
            // Called directly, so each call reflects the service's current value.
            return Service.GetProfileId();
        }

        /// <summary>
        /// retrieve the KeyFile path from the configuration
        /// </summary>
        /// <returns>KeyFile path</returns>
        public string GetKeyFilePath()
        {
            return Service.GetKeyFilePath();
        }

        /// <summary>
        /// Retrieve the Email address from the configuration
        /// </summary>
        /// <returns>Email Address string</returns>
        public string GetEmailAddress()
        {
            return Service.GetEmailAddress();
        }

        #endregion IAnalyticsManager implementation

        protected override string KeyPrefix
        {
            // The "Segment:Jallavik:" form matches the segment naming used by the other campaign
            // and analytics caches.
            get { return "Segment:Jallavik:GoogleAnalyticsV3"; }
        }
    }
}
