#region Using Directives


#endregion

namespace Jallavik.Profile 
{ 
    /// <summary>
    /// Time values here are in seconds.
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The interval of time, in seconds, before a Personal Info element's cached profile expires.  Default
        /// is one hour.
        /// </summary>
        public const double CacheProfileInterval = 3600;
    }
} 
