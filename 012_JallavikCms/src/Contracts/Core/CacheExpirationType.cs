namespace Jallavik.Cms.Contracts.Core
{
    /// <summary>
    /// The cache expiration type
    /// </summary>
    public enum CacheExpirationType
    {
        /// <summary>
        /// Value not set or unknown
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// At the specified time, the cached object will be removed
        /// </summary>
        Absolute = 1,

        /// <summary>
        /// A fixed deadline and a sliding window together (CacheService applies the sliding one)
        /// </summary>
        Both = 2,

        /// <summary>
        /// After the specified time has elapsed, the cached object will be removed
        /// </summary>
        Sliding = 3
    }
}
