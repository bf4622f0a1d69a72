using System;
using System.Collections.Generic;

using Jallavik.Cms.CampaignManagement;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.BusinessObjects.Caching.CampaignManagement
{
    /// <summary>
    /// Class that provides access to all ExactTarget functionality. Proxy class for going direct to server
    /// </summary>
    /// <excludeForJallavikDocs />
    public class ExactTargetCache : CacheService<IExactTargetManager>, IExactTargetManager
    {
        #region Constructors
        /// <summary>
        /// default constructor
        /// </summary>
        public ExactTargetCache()
        {
        }

        /// <summary>
        /// One parameter constructor that initializes the cache lifetime for this instance.
        /// </summary>
        /// <param name="cacheSeconds">
        /// How many seconds to add to the end of object's lifetime if it's been requested.
        /// </param>
        public ExactTargetCache(Int32 cacheSeconds)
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
        public ExactTargetCache(Int32 cacheSeconds, Int32 expirationType)
            : base(cacheSeconds, expirationType)
        {
        }
        #endregion Constructors

        #region Custom cache key
        protected override List<string> CreateSegmentKeys()
        {
            // A new list is built per call. Callers may add to it without affecting other calls.
            return new List<string>
            {
                "Segment:Jallavik",
                "Segment:Jallavik:CampaignManagement"
            };
        }
        #endregion Custom cache key

        #region IExactTargetManager implementation

        protected override string KeyPrefix
        {
            get
            {
                // This is a format string with three placeholders, not a literal prefix. It must
                // be passed through string.Format before use as a key.
                return "Segment:Jallavik:CampaignManagement:ET:Id:{0}:LangID:{1}:{2}";
            }
        }


        /// <summary>
        /// Authenticate
        /// </summary>
        /// <param name="exactTargetData">exact target data-passed by reference</param>
        /// <returns>true if authenticated.</returns>
        public bool Authenticate(ExactTargetData exactTargetData)
        {
            // Authentication is not cached; every call goes to the service.
            return Service.Authenticate(exactTargetData);
        }
        #endregion
    }
}
