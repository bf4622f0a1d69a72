using System;

namespace Jallavik.Cms.Common.Cache
{
    public class CacheHelper
    {
        private const string JALLAVIK_CACHE_PREFIX = "urn:Jallavik:";

        /// <summary>
        /// Turns underscores into colons and makes sure the key starts with the "urn:Jallavik:"
        /// prefix exactly once. For example, "_a_b" becomes ":a:b", leading colons are trimmed, and
        /// the result is "urn:Jallavik:a:b".
        /// </summary>
        public static string MakeUniqueKey(string key)
        {
            if (null == key)
            {
                throw new Exception("Null value passed to CacheHelper::MakeUniqueKey()");
            }

            String uniqueKey = key.Replace('_', ':');

            if (!uniqueKey.StartsWith(JALLAVIK_CACHE_PREFIX))
            {
                return (JALLAVIK_CACHE_PREFIX + uniqueKey.TrimStart(new char[] { ':' }));
            }
            else
            {
                return (uniqueKey);
            }
        }

        public static string MakeUniqueKey(string key, string component)
        {
            if (null == key || null == component)
            {
                throw new Exception("Null value passed to CacheHelper::MakeUniqueKey()");
            }

            // Underscores become colons and a trailing colon is added, so "Req_Comp" with key "x"
            // gives "urn:Jallavik:Req:Comp:x". Keys may collide, because "a_b" and "a:b" map to
            // the same string.
            String uniqueKey = component.Replace('_', ':');
            if (!uniqueKey.EndsWith(":"))
            {
                uniqueKey += ":";
            }

            return MakeUniqueKey(uniqueKey + key);
        }

        [Serializable]
        public struct CacheKeys
        {
            public const string SiteList = "JallavikSiteList";
            public const string MultiSiteList = "JallavikMultiSiteList";
            public const string IsMultiSite = "IsMultiSite";
        }
    }
}
