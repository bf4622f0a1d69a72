using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms;
using System.Web;
using System.Web.Caching;
using Jallavik.Cms.BusinessObjects.Caching;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Caching
{
	/// <summary>
	/// Cache operations used across the platform; segment keys group entries so that a whole group
	/// can be invalidated at once.
	/// </summary>
	public interface ICacheManager
	{
		/// <summary>
		/// Adds an item to the cache with a default sliding expiration and cache dependency of 1.5 hours.
		/// </summary>
		/// <param name="key"> The cache key used to reference the item to cache.</param>
		/// <param name="value">The item to cache.</param>
		void Add(string key, object value);

		/// <summary>
		/// Adds items to the cache with a specified sliding expiration and has no cache dependency.
		/// </summary>
		/// <param name="key"> The cache key used to reference the item to cache.</param>
		/// <param name="value">The item to cache.</param>
		/// <param name="slidingExpiration">Sliding expiration time</param>
		void Add(string key, object value, TimeSpan slidingExpiration);

		/// <summary>
		/// Puts the specified key.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <param name="value">The value.</param>
		/// <param name="cacheSegmentKeys">Adds the cache to one or more specified segment keys.</param>
		void Put(string key, object value, string[] cacheSegmentKeys = null);

		/// <summary>
		/// Puts the specified key.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <param name="value">The value.</param>
		/// <param name="slidingExpiration">The time to keep cached data past its last use.</param>
		/// <param name="cacheSegmentKeys">Adds the cache to one or more specified segment keys.</param>
		void Put(string key, object value, TimeSpan slidingExpiration, string[] cacheSegmentKeys = null);

		/// <summary>
		/// Puts the specified key.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <param name="value">The value.</param>
		/// <param name="absoluteExpiration">When the cache for this item should expire.</param>
		/// <param name="cacheSegmentKeys">Adds the cache to one or more specified segment keys.</param>
		void Put(string key, object value, DateTime absoluteExpiration, string[] cacheSegmentKeys = null);

		/// <summary>
		/// Puts the specified key.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <param name="value">The value.</param>
		/// <param name="priority">A relative cost of the object, as expressed by the enumeration.</param>
		void Put(string key, object value, CacheItemPriority priority);

		/// <summary>
		/// Puts the specified key.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <param name="value">The value to cache.</param>
		/// <param name="dependency">The depedendency of this specific object being added to cache.</param>
		void Put(string key, object value, CacheDependency dependency);

		/// <summary>
		/// Puts the specified key.
		/// </summary>
		/// <param name="key">The key.</param>
		/// <param name="value">The value to cache.</param>
		/// <param name="dependency">The depedendency of this specific object being added to cache.</param>
		/// <param name="slidingExpiration">The time to keep cached data past its last use.</param>
		void Put(string key, object value, CacheDependency dependency, TimeSpan slidingExpiration);
		
		/// <summary>
		/// Takes a list and caches the list and its items to in-memory.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="list">The list to cache</param>
		/// <param name="listKey">The key used to uniquely identify the list.</param>
		/// <param name="keyPrefix">The prefix to use when creating a unique key in the cached collection.</param>
		/// <param name="requiredSegmentKeys">The required segment keys added to invalidate these items in cache.</param>
		/// <param name="cacheSegmentKeys">Segment keys to add to these specific CachedList items.</param>
		void CacheList<T>(System.Collections.Generic.IEnumerable<T> list, string listKey, string keyPrefix, string[] requiredSegmentKeys, string[] cacheSegmentKeys = null) where T : class, Jallavik.Cms.ICmsDataObject;

		/// <summary>
		/// Takes a list and caches the list and its items to in-memory.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="list">The list to cache</param>
		/// <param name="listKey">The key used to uniquely identify the list.</param>
		/// <param name="itemKeyPrefix">The prefix to use when creating a unique key in the cached collection.</param>
		/// <param name="slidingExpiration">The time to keep cached data past its last use.</param>
		/// <param name="requiredSegmentKeys">The required segment keys added to invalidate these items in cache.</param>
		/// <param name="cacheSegmentKeys">Segment keys to add to these specific CachedList items.</param>
		void CacheList<T>(System.Collections.Generic.IEnumerable<T> list, string listKey, string itemKeyPrefix, TimeSpan slidingExpiration, string[] requiredSegmentKeys, string[] cacheSegmentKeys = null) where T : class, Jallavik.Cms.ICmsDataObject;

		/// <summary>
		/// Takes a list and caches the list and its items to in-memory.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="list">The list to cache</param>
		/// <param name="listKey">The key used to uniquely identify the list.</param>
		/// <param name="itemKeyPrefix">The prefix to use when creating a unique key in the cached collection.</param>
		/// <param name="absoluteExpiration">When the cache for this item should expire.</param>
		/// <param name="requiredSegmentKeys">The required segment keys added to invalidate these items in cache.</param>
		/// <param name="cacheSegmentKeys">Segment keys to add to these specific CachedList items.</param>
		void CacheList<T>(System.Collections.Generic.IEnumerable<T> list, string listKey, string itemKeyPrefix, DateTime absoluteExpiration, string[] requiredSegmentKeys, string[] cacheSegmentKeys = null) where T : class, Jallavik.Cms.ICmsDataObject;

		/// <summary>
		/// Takes a list and caches the list and its items to in-memory.
		/// </summary>
		/// <typeparam name="T">The Content Object (e.g. Content, Taxonomy, etc)</typeparam>
		/// <param name="descriptor">A <see cref="CacheListDescriptor"/> object containing all the necessary information and settings required to cache a list.</param>
		/// <param name="slidingExpiration">The time to keep cached data past its last use.</param>
		/// <exception cref="ArgumentNullException">List to cache was empty.</exception>
		void CacheList<T>(CacheListDescriptor<T> descriptor, TimeSpan? slidingExpiration = null) where T : class, Jallavik.Cms.ICmsDataObject;

		/// <summary>
		/// Takes a list and caches the list and its items to in-memory.
		/// </summary>
		/// <typeparam name="T">The Content Object (e.g. Content, Taxonomy, etc)</typeparam>
		/// <param name="descriptor">A <see cref="CacheListDescriptor"/> object containing all the necessary information and settings required to cache a list.</param>
		/// <param name="absoluteExpiration">When the cache for this item should expire.</param>
		/// <exception cref="ArgumentNullException">List to cache was empty.</exception>
		void CacheList<T>(CacheListDescriptor<T> descriptor, DateTime? absoluteExpiration = null) where T : class, Jallavik.Cms.ICmsDataObject;

		/// <summary>
		/// Gets a cached list. Does not affect sliding expirations.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="listKey">The key used to uniquely identify the list.</param>
		/// <param name="itemKeyPrefix">The prefix to use when creating a unique key in the cached collection.</param>
		/// <returns></returns>
		List<T> GetCachedList<T>(string listKey, string itemKeyPrefix) where T : class, Jallavik.Cms.ICmsDataObject;

		/// <summary>
		/// Gets a cached list. Does not affect sliding expirations.
		/// </summary>
		/// <typeparam name="T"></typeparam>
		/// <param name="listKey">The key used to uniquely identify the list.</param>
		/// <returns></returns>
		List<T> GetCachedList<T>(string listKey) where T : class, Jallavik.Cms.ICmsDataObject;

		/// <summary>
		/// Creates a cache segment that can be used to group sets of items in cache together.
		/// </summary>
		/// <param name="key"></param>
		void CreateCacheSegment(string key);

		/// <summary>
		/// Invalidates a cached item with the specified key.
		/// </summary>
		/// <param name="key"></param>
		void Invalidate(string key);

		/// <summary>
		/// Invalidates all cache entries that are part of this segment.
		/// </summary>
		/// <param name="key"></param>
		void InvalidateCacheSegment(string key);

		/// <summary>
		/// Clears the whole cache.
		/// </summary>
		/// <remarks>
		/// This will also clear all the internal data structures ekCacheKeys.
		/// </remarks>
		void Clear();

		/// <summary>
		/// Returns the total count of items in cache.
		/// </summary>
		int Count { get; }

		/// <summary>
		/// Gets a cached item
		/// </summary>
		/// <param name="key"></param>
		/// <returns>The cached item if it exists, null otherwise</returns>
		object Get(string key);

		/// <summary>
		/// Gets a cached item
		/// </summary>
		/// <param name="key"></param>
		/// <param name="Clone">Indicates whether to clone a full copy of the item from Cache</param>
		/// <returns>The cached item if it exists, null otherwise</returns>
		object Get(string key, bool Clone);

		/// <summary>
		/// Removes an item of the specified key from cache.
		/// </summary>
		/// <param name="key"></param>
		void Remove(string key);

		/// <summary>
		/// Indexer that enables the cacheing and retrieval of a cached item by using the "[]" brackets.
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		object this[string key] { get; set; }
	}
}
