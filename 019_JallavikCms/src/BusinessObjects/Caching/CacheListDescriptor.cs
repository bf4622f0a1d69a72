/*
 * Describes a prepared list for CacheManager.CacheList. Each Items pair is cached under its own
 * key with RequiredSegmentKeys, then ListKey stores the key list with FullSetCacheSegmentKeys; the
 * collections start empty, not null.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Caching
{
    public class CacheListDescriptor<T> where T : ICmsDataObject
    {
        public CacheListDescriptor()
        {
            Items = new Dictionary<string, T>();
            RequiredSegmentKeys = new string[0];
            FullSetCacheSegmentKeys = new string[0];
        }

        public IDictionary<string, T> Items { get; set; }

        public string ListKey { get; set; }

        public string[] RequiredSegmentKeys { get; set; }

        public string[] FullSetCacheSegmentKeys { get; set; }
    }
}
