/*
 * Pairs a cached value with a UTC timestamp that every read or write of Value updates, giving
 * caches a least-recently-used order to evict by.
 */
using System;

namespace Jallavik.ASM.BrameRia.AdaptiveImages
{
    internal class SlidingCacheItem<T>
    {
        private T value = default(T);

        public SlidingCacheItem(T value)
        {
            // Assigning through the property stamps the creation time as the first access.
            this.Value = value;
        }

        public DateTime LastAccessed { get; set; }

        public T Value
        {
            get
            {
                this.UpdateLastAccess();
                return this.value;
            }
            set
            {
                this.UpdateLastAccess();
                this.value = value;
            }
        }

        private void UpdateLastAccess()
        {
            this.LastAccessed = DateTime.UtcNow;
        }
    }
}
