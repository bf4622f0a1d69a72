/*
 * Keeps two in-memory caches for adaptive images on top of renditions held in the storage service.
 * Level 1 maps an image file name to its file info, and level 2 maps a rendition's cache path to
 * its bytes; level 2 is created only when L2 caching is enabled. Every rendition path comes from
 * GetCachedImagePath, which builds it from the image path and a device breakpoint, so GetImage,
 * InsertImage and both clear methods share the same keys. Once a level reaches its configured
 * size, it evicts the entry with the oldest access time, and reading a cached value refreshes that
 * time. The breakpoint list is loaded lazily on first use and reloaded after a full
 * ClearVolatileCache.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using Jallavik.Cms;
using Jallavik.Cms.Settings.Mobile;
using Jallavik.Storage;

namespace Jallavik.ASM.BrameRia.AdaptiveImages
{
    internal class AdaptiveImageProcessorCache
    {
        /// <summary>
        /// Replaced rather than cleared by ResetBreakpoints, so callers already holding the old
        /// list keep it.
        /// </summary>
        private Lazy<List<DeviceBreakpointData>> breakpoints;

        /// <summary>
        /// One shared instance; GetMd5Hash locks on it because a HashAlgorithm instance does not
        /// support concurrent ComputeHash calls.
        /// </summary>
        private MD5 md5Hash;

        protected AdaptiveImageSettingData AdaptiveImageSettings { get; set; }

        protected ConcurrentDictionary<string, SlidingCacheItem<ImageFileInfo>> Level1Cache { get; set; }

        protected ConcurrentDictionary<string, SlidingCacheItem<AdaptedImageData>> Level2Cache { get; set; }

        public List<DeviceBreakpointData> Breakpoints
        {
            get { return this.breakpoints.Value; }
        }

        public int Level1CacheCount
        {
            get { return this.Level1Cache.Count; }
        }

        public int Level2CacheCount
        {
            // Level 2 is null when L2 caching is off, so the count reports 0 instead of throwing;
            // level 1 is created in every case.
            get { return this.Level2Cache == null ? 0 : this.Level2Cache.Count; }
        }

        public AdaptiveImageProcessorCache(AdaptiveImageSettingData settings)
        {
            this.AdaptiveImageSettings = settings;
            this.md5Hash = MD5.Create();

            this.ResetBreakpoints();
            // concurrency level set to 10 per .NET documentation recommendations
            this.Level1Cache = new ConcurrentDictionary<string, SlidingCacheItem<ImageFileInfo>>(
                10,
                this.AdaptiveImageSettings.Level1CacheSize * 2); // 2x capacity to minimize rehashing
            if (this.AdaptiveImageSettings.EnableL2Caching)
            {
                this.Level2Cache = new ConcurrentDictionary<string, SlidingCacheItem<AdaptedImageData>>(
                    10,
                    this.AdaptiveImageSettings.Level2CacheSize * 2); // 2x capacity to minimize rehashing
            }
        }

        /// <summary>
        /// Deletes each breakpoint's rendition of the image from storage, using the same path rule
        /// GetImage reads from; in-memory entries stay until ClearVolatileCache(string) removes
        /// them.
        /// </summary>
        public void ClearPersistentCache(string imageFilePath)
        {
            try
            {
                foreach (DeviceBreakpointData breakpoint in this.Breakpoints)
                {
                    string cachedImagePath = this.GetCachedImagePath(imageFilePath, breakpoint);
                    StorageClient.Context.File.Delete(cachedImagePath);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        public void ClearVolatileCache()
        {
            // Swapping in a new Lazy makes the next Breakpoints read query the manager again, so
            // breakpoint changes take effect after a full clear.
            this.ResetBreakpoints();
            this.Level1Cache.Clear();
            if (this.Level2Cache != null)
            {
                this.Level2Cache.Clear();
            }
        }

        /// <summary>
        /// Removes one image's entries for every breakpoint: its level 1 info, keyed by the image's
        /// file name as InsertImageInfo stores it, and its level 2 image, keyed by the cached path
        /// as GetImage and InsertImage store them.
        /// </summary>
        public void ClearVolatileCache(string imageFilePath)
        {
            SlidingCacheItem<ImageFileInfo> imageInfoCacheItem;
            SlidingCacheItem<AdaptedImageData> imageCacheItem;
            foreach (DeviceBreakpointData breakpoint in this.Breakpoints)
            {
                string cachedImagePath = this.GetCachedImagePath(imageFilePath, breakpoint);
                // Level 1 is keyed by file name in InsertImageInfo, so the image file path is its
                // key.
                this.Level1Cache.TryRemove(imageFilePath, out imageInfoCacheItem);
                if (this.Level2Cache != null)
                {
                    this.Level2Cache.TryRemove(cachedImagePath, out imageCacheItem);
                }
            }
        }

        /// <summary>
        /// Checks level 2 first and reads storage only on a miss; a storage hit is wrapped with
        /// FileName set to the requested image. Returns null when neither the cache nor storage has
        /// the rendition.
        /// </summary>
        public AdaptedImageData GetImage(string imageFile, DeviceBreakpointData breakpoint)
        {
            SlidingCacheItem<AdaptedImageData> imageCacheItem = null;
            string cacheName = this.GetCachedImagePath(imageFile, breakpoint);
            if (this.Level2Cache != null)
            {
                this.Level2Cache.TryGetValue(cacheName, out imageCacheItem);
            }

            AdaptedImageData image = null;
            if (imageCacheItem == null && StorageClient.Context.File.Exists(cacheName))
            {
                using (MemoryStream ms = new MemoryStream())
                {
                    using (Stream stream = StorageClient.Context.File.DownloadStream(cacheName))
                    {
                        // Rewinds the download stream so the whole rendition is copied into the
                        // buffer.
                        stream.Position = 0x0;
                        stream.CopyTo(ms);
                    }

                    image = new AdaptedImageData();
                    image.CachePath = cacheName;
                    image.FileName = imageFile;
                    image.ImageContent = ms.ToArray();
                }

                // TryAddLevel2Cache does nothing when level 2 is disabled, so a storage hit with L2
                // caching off is still returned.
                this.TryAddLevel2Cache(image);
            }

            // Reading Value on a level 2 hit refreshes its access time, which keeps it away from
            // eviction.
            return imageCacheItem == null ? image : imageCacheItem.Value;
        }

        public ImageFileInfo GetImageInfo(string imageFile)
        {
            SlidingCacheItem<ImageFileInfo> imageInfoCacheItem = null;
            this.Level1Cache.TryGetValue(imageFile, out imageInfoCacheItem);
            // A miss returns null; a hit refreshes the entry's access time through Value.
            return imageInfoCacheItem == null ? null : imageInfoCacheItem.Value;
        }

        public AdaptedImageData InsertImage(AdaptedImageData image, DeviceBreakpointData breakpoint)
        {
            // FileName must already be set, since the cache path is derived from it. Only the
            // in-memory level 2 cache is touched; storage is not written here.
            image.CachePath = this.GetCachedImagePath(image.FileName, breakpoint);
            this.TryAddLevel2Cache(image);
            return image;
        }

        public void InsertImageInfo(ImageFileInfo info)
        {
            SlidingCacheItem<ImageFileInfo> imageInfoCacheItem = new SlidingCacheItem<ImageFileInfo>(info);
            // Keyed by info.FileName; TryAdd keeps an existing entry under the same key, so
            // re-inserting an image does not replace its info.
            if (this.Level1Cache.Count >= this.AdaptiveImageSettings.Level1CacheSize)
            {
                SlidingCacheItem<ImageFileInfo> removedCacheItem = null;
                // Sorting reads LastAccessed directly, not Value, so the scan itself refreshes no
                // timestamp; the whole dictionary is sorted on every insert at capacity.
                KeyValuePair<string, SlidingCacheItem<ImageFileInfo>> lruCacheItem =
                        this.Level1Cache.OrderBy(x => x.Value.LastAccessed).First();
                // If another thread removed the chosen entry first, TryRemove fails and the new
                // info is not added on this call.
                if (this.Level1Cache.TryRemove(lruCacheItem.Key, out removedCacheItem))
                {
                    this.Level1Cache.TryAdd(info.FileName, imageInfoCacheItem);
                }
            }
            else
            {
                this.Level1Cache.TryAdd(info.FileName, imageInfoCacheItem);
            }
        }

        /// <summary>
        /// Gets the path of the cached image rendition with the given breakpoint.
        /// </summary>
        /// 
        /// <param name="imageFile">Path to the image.</param>
        /// <param name="breakpoint">Breakpoint containing the cache path.</param>
        /// 
        /// <returns>Path to the cached image with the specified breakpoint.</returns>
        private string GetCachedImagePath(string imageFile, DeviceBreakpointData breakpoint)
        {
            string cachedFilename = string.Empty;
            string originalFilename = System.IO.Path.GetFileName(imageFile);
            string cachePath = System.IO.Path.GetDirectoryName(imageFile);
            string extension = System.IO.Path.GetExtension(imageFile).ToLower();
            // With CacheFolder 'C:\cache\' and label 'tablet', '/images/Logo.PNG' gives
            // 'C:\cache\tablet_<32 hex chars>.png'; hashing the lower-cased path makes case
            // variants of one path share a file.
            if (!string.IsNullOrEmpty(this.AdaptiveImageSettings.CacheFolder))
            {
                // we can't be 100% positive that the image is unique since it will just get whatever
                //  image file name is there.  Ex:  http://www.domain.com/images/jallavik.img and 
                //  http://www.domain.com/files/jallavik.img will render the same.  Appending a hash
                //  of the path ensures unique file names in a shared folder
                cachedFilename = string.Format("{0}\\{1}_{2}{3}",
                    this.AdaptiveImageSettings.CacheFolder.TrimEnd('\\'),
                    breakpoint.FileLabel,
                    this.GetMd5Hash(imageFile.ToLower()),
                    extension);
            }
            else
            {
                // Without a cache folder the rendition sits beside the original with the label
                // prefixed and the original casing kept: 'images\Logo.PNG' with label 'tablet'
                // gives 'images\tablet_Logo.PNG'.
                cachedFilename = string.Format("{0}\\{1}_{2}",
                    cachePath,
                    breakpoint.FileLabel,
                    originalFilename);
            }

            return cachedFilename;
        }

        private string GetMd5Hash(string input)
        {
            byte[] hash;
            lock (this.md5Hash)
            {
                hash = this.md5Hash.ComputeHash(Encoding.UTF8.GetBytes(input));
            }

            // Two lowercase hex digits per byte turn the 16-byte digest into 32 characters; this
            // formatting runs outside the lock.
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < hash.Length; i++)
            {
                sb.Append(hash[i].ToString("x2"));
            }

            return sb.ToString();
        }

        private void ResetBreakpoints()
        {
            // Passing true makes the Lazy thread-safe, so concurrent first reads run the manager
            // query only once, with a fresh criteria object.
            this.breakpoints = new Lazy<List<DeviceBreakpointData>>(() =>
                {
                    IDeviceBreakpointManager deviceBreakpointManager = ObjectFactory.Get<IDeviceBreakpointManager>();
                    DeviceBreakpointCriteria criteria = new DeviceBreakpointCriteria();
                    return deviceBreakpointManager.GetList(criteria);
                }, true);
        }

        private void TryAddLevel2Cache(AdaptedImageData image)
        {
            if (this.Level2Cache == null)
            {
                return;
            }

            // The null check comes after the disabled check, so with L2 off a null image returns
            // silently; GetImage calls this only after building an image.
            if (image == null)
            {
                throw new ArgumentNullException("image");
            }

            // FileSize is the length in whole kilobytes by integer division, so a 2,047-byte image
            // counts as 1 KB; larger items are still returned to callers but not cached.
            if (image.FileSize <= this.AdaptiveImageSettings.Level2CacheItemThresholdKB)
            {
                SlidingCacheItem<AdaptedImageData> imageCacheItem = new SlidingCacheItem<AdaptedImageData>(image);
                // Same eviction rule as level 1, keyed by CachePath, which is why InsertImage sets
                // the path before calling.
                if (this.Level2Cache.Count >= this.AdaptiveImageSettings.Level2CacheSize)
                {
                    SlidingCacheItem<AdaptedImageData> removedCacheItem = null;
                    KeyValuePair<string, SlidingCacheItem<AdaptedImageData>> lruCacheItem =
                            this.Level2Cache.OrderBy(x => x.Value.LastAccessed).First();
                    if (this.Level2Cache.TryRemove(lruCacheItem.Key, out removedCacheItem))
                    {
                        this.Level2Cache.TryAdd(image.CachePath, imageCacheItem);
                    }
                }
                else
                {
                    this.Level2Cache.TryAdd(image.CachePath, imageCacheItem);
                }
            }
        }
    }
}
