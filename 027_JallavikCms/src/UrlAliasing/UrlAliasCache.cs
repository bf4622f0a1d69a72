/*
 * Keeps five size-limited, in-memory lists of URL alias lookups, held in static fields shared by
 * every caller: manual aliases, automatic aliases split into a taxonomy list and a folder list,
 * per-site regular-expression rule lists, URLs or content known to have no alias, and community
 * aliases for users and groups. Each list is built lazily on first access, with its size and
 * capacity read from UrlAliasSettingsBL, and is reset by setting its field to null so that the
 * next access rebuilds it. Add methods stamp the entry with the current UTC time and, when the
 * list is at capacity, evict the entry with the oldest stamp before adding. Lookups search without
 * holding the lock. An entry older than its configured duration in seconds is removed by the read
 * that finds it and reported as a miss. Most changes to the lists take the single _PadLock object.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Collections;
using System.Collections.Generic;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.ConcurrentCollections;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using System.Linq;

namespace Jallavik.Cms.UrlAliasing
{
	/// <summary>
	/// Apart from the manual, auto and community clear methods, every member is static, and those
	/// three methods also act only on static fields, so clearing through any instance affects all
	/// callers.
	/// </summary>
	internal class UrlAliasCache
	{
		/// <summary>
		/// One lock guards all five lists. It is taken re-entrantly: the Add and removal paths call
		/// helpers that lock it again, which Monitor allows on the same thread.
		/// </summary>
		private static readonly object _PadLock = new object();

		#region Manual Cache Members
		// manual cache variables
        private static ConcurrentList<UrlAliasManualData> _ManualAlaisCache = null;

		/// <summary>
		/// Builds the list on first access inside the lock and records its capacity at the same
		/// moment, so the two stay in step. After a clear sets the field to null, the next access
		/// rebuilds the list with whatever the settings hold then. The return happens outside the
		/// lock, so a caller can receive the instance just before a concurrent clear drops it.
		/// </summary>
		private static ConcurrentList<UrlAliasManualData> ManualAlaisCache
		{
			get
            {
                lock (_PadLock)
                {
                    if (_ManualAlaisCache == null)
                    {
                        _ManualAlaisCache = new ConcurrentList<UrlAliasManualData>(UrlAliasSettingsBL.ManualCacheSize);
                        _ManualCacheCapacity = UrlAliasSettingsBL.ManualCacheSize;
                    }
                }
				return (_ManualAlaisCache);
			}
		}
        /// <summary>
        /// Written only when the manual list is built; IsManualCacheFull compares against it.
        /// </summary>
        private static int _ManualCacheCapacity;
		/// <summary>
		/// Uses equality, not greater-or-equal, because each add first evicts one entry at
		/// capacity. Example: with capacity 3 and count 3, eviction brings the count to 2 and the
		/// add brings it back to 3.
		/// </summary>
		private static bool IsManualCacheFull
		{
			get
			{
				return (ManualAlaisCache.Count == _ManualCacheCapacity);
			}

		}
		/// <summary>
		/// Returns the live list itself, so callers see cached entries and can change them.
		/// </summary>
		public static ConcurrentList<UrlAliasManualData> GetManualAlaisCache
		{
			get
			{
				return (ManualAlaisCache);
			}
		}
		/// <summary>
		/// Matches the alias case-insensitively under the current culture, a host that is either
		/// empty (matching any site) or equal to site, and the exact language; the first match
		/// wins. Returns an empty string on a miss or on an expired match, and in the expired case
		/// the entry is also removed so later calls miss as well.
		/// </summary>
		public static string GetManualAliasTarget(string alias, string site, int languageId)
		{
			string target = string.Empty;
			var result = ManualAlaisCache.FirstOrDefault(p =>
				p.AliasPageName.Equals(alias, StringComparison.CurrentCultureIgnoreCase) &&
				(p.HostName == string.Empty || p.HostName.Equals(site, StringComparison.CurrentCultureIgnoreCase)) &&
				p.ContentLanguage == languageId);
			if (result != null)
			{
				// Check for the time stamp of this site map alias 
				// If expired remove the data from the cache else return the value
				if (IsExpired(result.TimeStamp, UrlAliasSettingsBL.ManualCacheDuration))
				{
                    RemoveManual(result);
				}
				else
				{
					target = result.Target;
				}
			}

			return target;
		}
		/// <summary>
		/// Reverse lookup for a content item. Only default, enabled entries whose own FileExtension
		/// is in PageExtensionList qualify, and DisplayAlias is returned rather than Target.
		/// </summary>
		public static string GetManualAliasForContent(long contentId, int languageId)
		{
			string target = string.Empty;

			var result = ManualAlaisCache.FirstOrDefault(p =>
				p.ContentId == contentId && p.ContentLanguage == languageId 
				&& p.IsDefault && p.IsEnabled &&  UrlAliasSettingsBL.PageExtensionList.Contains(p.FileExtension));

			if (result != null)
			{
				// Check for the time stamp of this site map alias 
				// If expired remove the data from the cache else return the value
				if (IsExpired(result.TimeStamp, UrlAliasSettingsBL.ManualCacheDuration))
				{
					RemoveManual(result);
				}
				else
				{
					target = result.DisplayAlias;
				}
			}

			return target;
		}
		/// <summary>
		/// Overwrites the caller's TimeStamp, so the entry's age counts from insertion. The full
		/// check, the eviction and the add run under one lock, so concurrent adders cannot
		/// interleave between the check and the add.
		/// </summary>
		public static void AddToManualCache(UrlAliasManualData data)
		{
			lock (_PadLock)
			{
				data.TimeStamp = DateTime.UtcNow;

				if (IsManualCacheFull)
					RemoveExcessManual();

				ManualAlaisCache.Add(data);
			}

		}
		/// <summary>
		/// Removes at most one manual entry and at most one taxonomy entry for the content and
		/// language. Each removal helper re-enters the lock already held here.
		/// </summary>
		public static void RemoveCacheForDeletedContent(long contentId, int languageId)
		{
			lock (_PadLock)
			{
				var ManualResult = ManualAlaisCache.FirstOrDefault(p => p.ContentId == contentId && p.ContentLanguage == languageId);
				if (ManualResult != null)
					RemoveManual(ManualResult);
				var AutoResult = TaxonomyAlaisCache.FirstOrDefault(p => p.ContentId == contentId && p.LanguageId == languageId);
				if (AutoResult != null)
					RemoveExpiredTaxonomy(AutoResult);
			}

		}
		/// <summary>
		/// Takes the lock itself because the lookups, which search unlocked, call it to drop
		/// expired entries.
		/// </summary>
		private static void RemoveManual(UrlAliasManualData data)
		{
			lock (_PadLock)
			{
				ManualAlaisCache.Remove(data);
			}
		}
		/// <summary>
		/// Evicts the entry with the smallest TimeStamp, taking the first one in list order when
		/// several share it. It has no lock of its own and is reached only from AddToManualCache
		/// while the lock is held and the count equals capacity; Min over an empty list would
		/// throw.
		/// </summary>
		private static void RemoveExcessManual()
		{
            DateTime OldestDate = ManualAlaisCache.Min(p => p.TimeStamp);

            var result = ManualAlaisCache.FirstOrDefault(r => r.TimeStamp == OldestDate);

			if (result != null)
			{
				ManualAlaisCache.Remove(result);
			}
		}
		/// <summary>
		/// Clear empties the list before the field is dropped, so a caller still holding the old
		/// instance from GetManualAlaisCache sees it empty.
		/// </summary>
		public void ClearManualAliasCache()
		{
			lock (_PadLock)
			{
                if (_ManualAlaisCache != null)
                {
                    _ManualAlaisCache.Clear();

                    _ManualAlaisCache = null;
                }
			}

		}

        #endregion

        #region Auto Cache Members

        // auto cache variables
        private static ConcurrentList<UrlAliasAutoData> _FolderAlaisCache = null;
        /// <summary>
        /// The taxonomy and folder lists share _AutoCacheCapacity, which both getters set from
        /// AutoCacheSize.
        /// </summary>
        private static ConcurrentList<UrlAliasAutoData> _TaxonomyAlaisCache = null;

        /// <summary>
        /// Same lazy pattern as the manual list. Building either auto list rewrites the shared
        /// capacity.
        /// </summary>
        private static ConcurrentList<UrlAliasAutoData> FolderAlaisCache
        {
            get
            {
                lock (_PadLock)
                {
                    if (_FolderAlaisCache == null)
                    {
                        _FolderAlaisCache = new ConcurrentList<UrlAliasAutoData>(UrlAliasSettingsBL.AutoCacheSize);
                        _AutoCacheCapacity = UrlAliasSettingsBL.AutoCacheSize;
                    }
                }
                return (_FolderAlaisCache);
            }
        }

        private static ConcurrentList<UrlAliasAutoData> TaxonomyAlaisCache
        {
            get
            {
                lock (_PadLock)
                {
                    if (_TaxonomyAlaisCache == null)
                    {
                        _TaxonomyAlaisCache = new ConcurrentList<UrlAliasAutoData>(UrlAliasSettingsBL.AutoCacheSize);
                        _AutoCacheCapacity = UrlAliasSettingsBL.AutoCacheSize;
                    }
                }
                return (_TaxonomyAlaisCache);
            }
        }

        /// <summary>
        /// Written by whichever auto getter builds its list, both from the same setting, so a
        /// single value serves both fullness checks.
        /// </summary>
        private static int _AutoCacheCapacity;
        /// <summary>
        /// Equality check. Evicting before each add keeps the folder count from passing capacity.
        /// </summary>
        private static bool IsFolderCacheFull
        {
            get
            {
                return (FolderAlaisCache.Count == _AutoCacheCapacity);
            }
        }

        private static bool IsTaxonomyCacheFull
        {
            get
            {
                return (TaxonomyAlaisCache.Count == _AutoCacheCapacity);
            }
        }

        public static ConcurrentList<UrlAliasAutoData> GetFolderAlaisCache
        {
            get
            {
                return (FolderAlaisCache);
            }
        }

        public static ConcurrentList<UrlAliasAutoData> GetTaxonomyAlaisCache
        {
            get
            {
                return (TaxonomyAlaisCache);
            }
        }

        /// <summary>
        /// Tries the taxonomy list first and falls back to the folder list only when taxonomy
        /// yields nothing, which includes a taxonomy match that has just been removed as expired.
        /// The extension test looks at the argument, not the row, so an extension outside
        /// PageExtensionList makes both searches miss and returns an empty string.
        /// </summary>
        public static string GetAutoAliasTarget(string alias, string site, int languageId, string fileExtension)
        {
            string target = string.Empty;
            UrlAliasAutoData row;
            bool itemExpired;

            // first search in the taxonomy cache
            row = TaxonomyAlaisCache.FirstOrDefault(p =>
                    p.AliasName.Equals(alias, StringComparison.CurrentCultureIgnoreCase) &&
                    (p.HostName == string.Empty || p.HostName.Equals(site, StringComparison.CurrentCultureIgnoreCase)) &&
                    p.LanguageId == languageId &&
                    UrlAliasSettingsBL.PageExtensionList.Contains(fileExtension));

            if (row != null)
            {
                // Same rule as IsExpired: strictly more than AutoCacheDuration seconds. Example:
                // with a duration of 300, an entry 300.5 seconds old is expired, while one 299
                // seconds old is returned.
                itemExpired = (DateTime.UtcNow - row.TimeStamp).TotalSeconds > UrlAliasSettingsBL.AutoCacheDuration;

                // Check for the time stamp of this site map alias 
                // If expired remove the data from the cache else return the value
                if (itemExpired)
                {
                    RemoveExpiredTaxonomy(row);
                }
                else
                {
                    target = row.Target;
                }
            }

            // Only the string is tested, so a taxonomy row whose Target is empty also sends the
            // search on to the folder list.
            if (string.IsNullOrEmpty(target))
            {
                row = FolderAlaisCache.FirstOrDefault(p =>
                        p.AliasName.Equals(alias, StringComparison.CurrentCultureIgnoreCase) &&
                        (p.HostName == string.Empty || p.HostName.Equals(site, StringComparison.CurrentCultureIgnoreCase)) &&
                        p.LanguageId == languageId &&
                        UrlAliasSettingsBL.PageExtensionList.Contains(fileExtension));

                if (row != null)
                {
                    itemExpired = (DateTime.UtcNow - row.TimeStamp).TotalSeconds > UrlAliasSettingsBL.AutoCacheDuration;

                    // Check for the time stamp of this site map alias 
                    // If expired remove the data from the cache else return the value
                    if (itemExpired)
                    {
                        RemoveExpiredFolder(row);
                    }
                    else
                    {
                        target = row.Target;
                    }
                }
            }
            return (target);
        }

        /// <summary>
        /// Reverse lookup by content and language, in the same taxonomy-then-folder order,
        /// returning AliasName. No default, enabled or extension filter applies here.
        /// </summary>
        public static string GetAutoAliasForContent(long contentId, int languageId)
        {
            string target = string.Empty;
            UrlAliasAutoData row;
            bool itemExpired;

            row = TaxonomyAlaisCache.FirstOrDefault(p =>
                p.ContentId == contentId 
                && p.LanguageId == languageId);

            if (row != null)
            {
                itemExpired = (DateTime.UtcNow - row.TimeStamp).TotalSeconds > UrlAliasSettingsBL.AutoCacheDuration;

                if (itemExpired)
                {
                    RemoveExpiredTaxonomy(row);
                }
                else
                {
                    target = row.AliasName;
                }
            }

            if (string.IsNullOrEmpty(target))
            {
                row = FolderAlaisCache.FirstOrDefault(p =>
                    p.ContentId == contentId 
                    && p.LanguageId == languageId);
                    
                if (row != null)
                {
                    itemExpired = (DateTime.UtcNow - row.TimeStamp).TotalSeconds > UrlAliasSettingsBL.AutoCacheDuration;

                    if (itemExpired)
                    {
                        RemoveExpiredFolder(row);
                    }
                    else
                    {
                        target = row.AliasName;
                    }
                }
            }
            return (target);
        }

        /// <summary>
        /// When full, evicts the oldest taxonomy entry and then adds; the folder list is not
        /// touched.
        /// </summary>
        public static void AddToTaxonomyCache(UrlAliasAutoData data)
        {
            lock (_PadLock)
            {
                data.TimeStamp = DateTime.UtcNow;

                if (IsTaxonomyCacheFull)
                    RemoveExcessTaxonomy();

                TaxonomyAlaisCache.Add(data);
            }
        }

        /// <summary>
        /// Mirror of AddToTaxonomyCache for the folder list, with the same stamp, evict and add
        /// order under the lock.
        /// </summary>
        public static void AddToFolderCache(UrlAliasAutoData data)
        {
            lock (_PadLock)
            {
                data.TimeStamp = DateTime.UtcNow;

                if (IsFolderCacheFull)
                    RemoveExcessFolder();
                FolderAlaisCache.Add(data);
            }

        }

        /// <summary>
        /// Used both for expiry on read and for content deletion; it takes the lock so unlocked
        /// readers can call it.
        /// </summary>
        private static void RemoveExpiredTaxonomy(UrlAliasAutoData row)
        {
            lock (_PadLock)
            {
                TaxonomyAlaisCache.Remove(row);
            }
        }

        private static void RemoveExpiredFolder(UrlAliasAutoData row)
        {
            lock (_PadLock)
            {
                FolderAlaisCache.Remove(row);
            }
        }

        /// <summary>
        /// Oldest-stamp eviction, like RemoveExcessManual, and reached only under the lock from
        /// AddToTaxonomyCache.
        /// </summary>
        private static void RemoveExcessTaxonomy()
        {
            DateTime OldestDate = TaxonomyAlaisCache.Min(p => p.TimeStamp);
            var result = TaxonomyAlaisCache.FirstOrDefault(r => r.TimeStamp == OldestDate);

            if (result != null)
            {
                TaxonomyAlaisCache.Remove(result);
            }
        }

        private static void RemoveExcessFolder()
        {
            DateTime OldestDate = FolderAlaisCache.Min(p => p.TimeStamp);
            var result = FolderAlaisCache.FirstOrDefault(r => r.TimeStamp == OldestDate);

            if (result != null)
            {
                FolderAlaisCache.Remove(result);
            }
        }

        /// <summary>
        /// Clears and drops both auto lists within one lock hold, so both are rebuilt, with their
        /// capacity read again, on the next access.
        /// </summary>
        public void ClearAutoAliasCache()
        {
            lock (_PadLock)
            {
                if (_FolderAlaisCache != null)
                {
                    _FolderAlaisCache.Clear();
                    _FolderAlaisCache = null;
                }
                if (_TaxonomyAlaisCache != null)
                {
                    _TaxonomyAlaisCache.Clear();
                    _TaxonomyAlaisCache = null;
                }
            }
        }

        #endregion

        #region Regex cache Members

        // regex cache variables
        private static ConcurrentList<RegExCacheData> _RegExAlaisCache = null;

        /// <summary>
        /// Same lazy build pattern, sized from RegExCacheSize.
        /// </summary>
        private static ConcurrentList<RegExCacheData> RegExAlaisCache
        {
            get
            {
                lock (_PadLock)
                {
                    if (_RegExAlaisCache == null)
                    {
                        _RegExAlaisCache = new ConcurrentList<RegExCacheData>(UrlAliasSettingsBL.RegExCacheSize);
                        _RegExCacheCapacity = UrlAliasSettingsBL.RegExCacheSize;
                    }
                }
                return (_RegExAlaisCache);
            }
        }

        /// <summary>
        /// Recorded when the list is built, but IsRegExCacheFull reads the setting directly instead
        /// of this field.
        /// </summary>
        private static int _RegExCacheCapacity;
        /// <summary>
        /// Compares against whatever RegExCacheSize returns at the moment of the check.
        /// </summary>
        private static bool IsRegExCacheFull
        {
            get
            {
                return RegExAlaisCache.Count == UrlAliasSettingsBL.RegExCacheSize;
            }
        }

        /// <summary>
        /// Finds the site's entry by ordinal, case-sensitive string equality. A miss and an expired
        /// entry both return a new empty list. A hit returns the stored list object itself, so
        /// changes a caller makes to it alter the cached rules.
        /// </summary>
        public static List<UrlAliasRegExData> GetListRegEx(string site)
        {
            List<UrlAliasRegExData> regExList = new List<UrlAliasRegExData>();

            RegExCacheData data = RegExAlaisCache.FirstOrDefault(p => p.Site == site);

            if (data != null)
            {
                if (IsExpired(data.TimeStamp, UrlAliasSettingsBL.RegExCacheDuration))
                {
                    RemoveRegex(data);
                }
                else
                    regExList = data.data;
            }
            return regExList;
        }

        /// <summary>
        /// Wraps the given list, the site and the current time into a new entry. The list is stored
        /// by reference, and no check for an existing entry for the same site is made here.
        /// </summary>
        public static void AddToRegExCache(List<UrlAliasRegExData> listData, string site)
        {
            RegExCacheData data = new RegExCacheData();
            lock (_PadLock)
            {
                data.TimeStamp = DateTime.UtcNow;
                data.data = listData;
                data.Site = site;

                if (IsRegExCacheFull)
                    RemoveExcessRegEx();

                RegExAlaisCache.Add(data);
            }
        }

        private static void RemoveRegex(RegExCacheData row)
        {
            lock (_PadLock)
            {
                RegExAlaisCache.Remove(row);
            }
        }

        /// <summary>
        /// Oldest-stamp eviction, reached only under the lock from AddToRegExCache when the count
        /// equals the setting.
        /// </summary>
        private static void RemoveExcessRegEx()
        {
            DateTime OldestDate = RegExAlaisCache.Min(p => p.TimeStamp);
            RegExCacheData result = RegExAlaisCache.FirstOrDefault(r => r.TimeStamp == OldestDate);

            if (result != null)
            {
                RegExAlaisCache.Remove(result);
            }
        }

        /// <summary>
        /// Static, unlike the manual, auto and community clear methods.
        /// </summary>
        public static void ClearRegExAliasCache()
        {
            lock (_PadLock)
            {
                if (_RegExAlaisCache != null)
                {
                    _RegExAlaisCache.Clear();
                    _RegExAlaisCache = null;
                }
            }
        }

        #endregion

        #region Non-Alias cache member

        // non-alias cache variables
        private static ConcurrentList<NonAliasData> _NonAliasCache = null;

        /// <summary>
        /// Same lazy build pattern, sized from NonAliasCacheSize.
        /// </summary>
        private static ConcurrentList<NonAliasData> NonAliasCache
        {
            get
            {
                lock (_PadLock)
                {
                    if (_NonAliasCache == null)
                    {
                        _NonAliasCache = new ConcurrentList<NonAliasData>(UrlAliasSettingsBL.NonAliasCacheSize);
                        _NonAliasCacheCapacity = UrlAliasSettingsBL.NonAliasCacheSize;
                    }
                }
                return (_NonAliasCache);
            }
        }
        private static int _NonAliasCacheCapacity;
        private static bool IsNonAliasCacheFull
        {
            get
            {
                return NonAliasCache.Count == _NonAliasCacheCapacity;
            }
        }

        /// <summary>
        /// URL, host and language are compared case-insensitively under the invariant culture.
        /// Because the loop breaks after one pass, only the first match is examined: a fresh first
        /// match returns true, while an expired one is removed and false is returned even if a
        /// later duplicate would be fresh. The parameters and the outcome are written to trace.
        /// </summary>
        public static bool IsNonAlias(string url, string host, int languageId)
        {
            bool isNonAlias = false;

            Utilities.WriteToTrace("NonAlias Cache Parameters: Url : " + url + "Host : " + host + "languageId : " + languageId.ToString());

            IEnumerable<NonAliasData> list = NonAliasCache.Where(p => p.Url.Equals(url, StringComparison.InvariantCultureIgnoreCase) && p.Host.Equals(host, StringComparison.InvariantCultureIgnoreCase) && p.LanguageId == languageId);
            foreach (NonAliasData nonAliasData in list)
            {
                if (IsExpired(nonAliasData.TimeStamp, UrlAliasSettingsBL.NonAliasCacheDuration))
                {
                    Utilities.WriteToTrace("NonAlias cache read: The row duration in the cache has expired.");
                    RemoveNonAlias(nonAliasData);
                }
                else
                {
                    isNonAlias = true;
                    Utilities.WriteToTrace("NonAlias cache read: The row is in the cache.");
                }

                break;
            }

            return isNonAlias;
        }

        /// <summary>
        /// Content-keyed check that matches only ContentId and language, so host and URL play no
        /// part.
        /// </summary>
        public static bool IsNonAlias(long contentId, int languageId)
        {
            bool isNonAlias = false;

            Utilities.WriteToTrace("NonAlias Cache Parameters: contentId : " + contentId.ToString() + "languageId : " + languageId.ToString());

            // Unlike the URL overload, this uses FirstOrDefault, so again only the first match
            // decides the result.
            NonAliasData data = NonAliasCache.FirstOrDefault(p => p.ContentId == contentId && p.LanguageId == languageId);
            if (data != null)
            {
                // Check for the time stamp of this site map alias 
                // If exprired remove the data from the cache else return the value
                if (IsExpired(data.TimeStamp, UrlAliasSettingsBL.NonAliasCacheDuration))
                {
                    Utilities.WriteToTrace("NonAlias cache read: The row duration in the cache has expired.");
                    RemoveNonAlias(data);
                }
                else
                {
                    Utilities.WriteToTrace("NonAlias cache read: The row is in the cache.");
                    isNonAlias = true;
                }
            }

            return isNonAlias;

        }

        /// <summary>
        /// URL-keyed entry; ContentId is not set here.
        /// </summary>
        public static void AddNonAlias(string url, string host, int languageId)
        {
            lock (_PadLock)
            {
                NonAliasData Data = new NonAliasData();
                Data.Url = url;
                Data.Host = host;
                Data.LanguageId = languageId;
                Data.TimeStamp = DateTime.UtcNow;

                if (IsNonAliasCacheFull)
                    RemoveExcessNonAlias();
                NonAliasCache.Add(Data);
            }

        }

        /// <summary>
        /// Content-keyed entry with empty Url and Host, so it can match the URL overload of
        /// IsNonAlias only when that overload is called with an empty url and host.
        /// </summary>
        public static void AddNonAlias(long contentId, int languageId)
        {
            lock (_PadLock)
            {
                NonAliasData Data = new NonAliasData();
                Data.Host = string.Empty;
                Data.ContentId = contentId;
                Data.LanguageId = languageId;
                Data.TimeStamp = DateTime.UtcNow;
                Data.Url = string.Empty;

                if (IsNonAliasCacheFull)
                    RemoveExcessNonAlias();
                NonAliasCache.Add(Data);
            }

        }

        private static void RemoveNonAlias(NonAliasData row)
        {
            lock (_PadLock)
            {
                NonAliasCache.Remove(row);
            }
        }
        /// <summary>
        /// Oldest-stamp eviction, reached only under the lock from the two AddNonAlias overloads.
        /// </summary>
        private static void RemoveExcessNonAlias()
        {
            DateTime OldestDate = NonAliasCache.Min(p => p.TimeStamp);
            NonAliasData result = NonAliasCache.FirstOrDefault(r => r.TimeStamp == OldestDate);

            if (result != null)
            {
                NonAliasCache.Remove(result);
            }
        }

        /// <summary>
        /// Static; ClearAll does not call it.
        /// </summary>
        public static void ClearNonAliasCache()
        {
            lock (_PadLock)
            {
                if (_NonAliasCache != null)
                {
                    _NonAliasCache.Clear();
                    _NonAliasCache = null;
                }
            }
        }

        #endregion

        #region Community Site Aliasing

        // Community site cache variables
        private static ConcurrentList<UrlAliasCommunityData> _CommunityAlaisCache = null;

        /// <summary>
        /// The list is presized from ManualCacheSize while its fullness limit comes from
        /// CommunityCacheSize, so these two numbers can differ.
        /// </summary>
        private static ConcurrentList<UrlAliasCommunityData> CommunityAlaisCache
        {
            get
            {
                lock (_PadLock)
                {
                    if (_CommunityAlaisCache == null)
                    {
                        _CommunityAlaisCache = new ConcurrentList<UrlAliasCommunityData>(UrlAliasSettingsBL.ManualCacheSize);
                        _CommunityCacheCapacity = UrlAliasSettingsBL.CommunityCacheSize;
                    }
                }
                return (_CommunityAlaisCache);
            }
        }
        private static int _CommunityCacheCapacity;

        private static bool IsCommunityCacheFull
        {
            get
            {
                return CommunityAlaisCache.Count == _CommunityCacheCapacity;
            }

        }
        /// <summary>
        /// Exposes the live community list, as the manual and auto accessors do.
        /// </summary>
        public static ConcurrentList<UrlAliasCommunityData> GetCommunityAlaisCache
        {
            get
            {
                return (CommunityAlaisCache);
            }
        }
        /// <summary>
        /// Matches path, display name and extension case-insensitively under the invariant culture,
        /// and the site by id. Expiry uses CommunityCacheDuration, and an expired match is removed
        /// and returns an empty string.
        /// </summary>
        public static string GetCommunityAliasTarget(long siteid, string aliasPath, string aliasName, string fileExtension)
        {
            string target = string.Empty;
            var result = CommunityAlaisCache.FirstOrDefault(c => c.AliasPath.Equals(aliasPath, StringComparison.InvariantCultureIgnoreCase)
                && c.SiteId == siteid && c.DisplayName.Equals(aliasName, StringComparison.InvariantCultureIgnoreCase)
                && c.FileExtension.Equals(fileExtension, StringComparison.InvariantCultureIgnoreCase));

            if (result != null)
            {
                if (IsExpired(result.TimeStamp, UrlAliasSettingsBL.CommunityCacheDuration))
                {
                    RemoveCommunityItem(result);
                }
                else
                {
                    target = result.Target;
                }
            }
            return target;
        }

        /// <summary>
        /// This overload matches the combined alias name instead of path plus display name, with
        /// the same site, extension and expiry rules.
        /// </summary>
        public static string GetCommunityAliasTarget(long siteid, string alias, string fileExtension)
        {
            string target = string.Empty;
            var result = CommunityAlaisCache.FirstOrDefault(c => c.AliasName.Equals(alias, StringComparison.InvariantCultureIgnoreCase)
                && c.SiteId == siteid && c.FileExtension.Equals(fileExtension, StringComparison.InvariantCultureIgnoreCase));

            if (result != null)
            {
                if (IsExpired(result.TimeStamp, UrlAliasSettingsBL.CommunityCacheDuration))
                {
                    RemoveCommunityItem(result);
                }
                else
                {
                    target = result.Target;
                }
            }
            return target;
        }

        /// <summary>
        /// Returns the AliasName of the first default, enabled, user-type entry for the id. An
        /// expired match is removed and gives an empty string.
        /// </summary>
        public static string GetAliasForUser(long userId)
        {
            string alias = string.Empty;
            var result = CommunityAlaisCache.FirstOrDefault(p =>
                p.ObjectId ==  userId &&
                p.IsDefault && p.IsEnabled && p.CommunityAliasType == EkEnumeration.CommunityAliasType.User);

            if (result != null)
            {
                if (IsExpired(result.TimeStamp, UrlAliasSettingsBL.CommunityCacheDuration))
                {
                    RemoveCommunityItem(result);
                }
                else
                {
                    alias = result.AliasName;
                }
            }

            return alias;
        }

        /// <summary>
        /// Same as GetAliasForUser, but for group-type entries.
        /// </summary>
        public static string GetAliasForGroup(long groupId)
        {
            string alias = string.Empty;

            var result = CommunityAlaisCache.FirstOrDefault(p =>
                p.ObjectId == groupId &&
                p.IsDefault && p.IsEnabled && p.CommunityAliasType == EkEnumeration.CommunityAliasType.Group);

            if (result != null)
            {
                if (IsExpired(result.TimeStamp, UrlAliasSettingsBL.CommunityCacheDuration))
                {
                    RemoveCommunityItem(result);
                }
                else
                {
                    alias = result.AliasName;
                }
            }

            return alias;
        }

        /// <summary>
        /// Stamps, evicts the oldest entry when full, and adds, all under the lock.
        /// </summary>
        public static void AddToCommunityCache(UrlAliasCommunityData data)
        {
            lock (_PadLock)
            {
                data.TimeStamp = DateTime.UtcNow;

                if (IsCommunityCacheFull)
                    RemoveExcessCommunity();

                CommunityAlaisCache.Add(data);
            }
        }

        /// <summary>
        /// Drops the reference without taking the lock or emptying the list, so a holder of the old
        /// list keeps its entries, whereas ClearCommunityAliasCache empties the list first.
        /// </summary>
        public static void ClearCache()
        {
            _CommunityAlaisCache = null;
        }

        /// <summary>        
        /// remove cached item
        /// </summary>
        /// <param name="itemId">object id</param>
        public static void RemoveCommunityItem(long itemId, EkEnumeration.CommunityAliasType itemType)
        {
            // Every entry with that object id and type is removed, including non-default and
            // disabled aliases; each removal takes the lock separately.
            IEnumerable<UrlAliasCommunityData> result = CommunityAlaisCache.Where(p => p.ObjectId ==  itemId && p.CommunityAliasType == itemType);

            foreach (UrlAliasCommunityData row in result)
            {
                RemoveCommunityItem(row);
            }
        }

        private static void RemoveCommunityItem(UrlAliasCommunityData data)
        {
            lock (_PadLock)
            {
                CommunityAlaisCache.Remove(data);
            }
        }

        /// <summary>
        /// Oldest-stamp eviction, reached only under the lock from AddToCommunityCache.
        /// </summary>
        private static void RemoveExcessCommunity()
        {
            DateTime OldestDate = CommunityAlaisCache.Min(p => p.TimeStamp);
            var result = CommunityAlaisCache.FirstOrDefault(r => r.TimeStamp == OldestDate);

            if (result != null)
            {
                CommunityAlaisCache.Remove(result);
            }
        }

        public void ClearCommunityAliasCache()
        {
            lock (_PadLock)
            {
                if (_CommunityAlaisCache != null)
                {
                    _CommunityAlaisCache.Clear();
                    _CommunityAlaisCache = null;
                }
            }
        }

        #endregion
        /// <summary>
        /// The duration is in seconds and the test is strictly greater. Example: with a duration of
        /// 60, an entry stamped 60 seconds ago is not expired, while one stamped 61 seconds ago is.
        /// A timestamp in the future gives a negative age and so counts as not expired.
        /// </summary>
        private static bool IsExpired(DateTime timestamp, int duration)
        {
            bool expired = false;
            if ((DateTime.UtcNow - timestamp).TotalSeconds > duration)
            {
                expired = true;
            }

            return expired;
        }

        /// <summary>
        /// Calls the manual, auto, regex and community clears in turn. Each takes and releases the
        /// lock separately, so a concurrent reader may find some lists already cleared and others
        /// not yet.
        /// </summary>
        public void ClearAll()
        {
            ClearManualAliasCache();
            ClearAutoAliasCache();
            ClearRegExAliasCache();
            ClearCommunityAliasCache();
        }

    }
}
