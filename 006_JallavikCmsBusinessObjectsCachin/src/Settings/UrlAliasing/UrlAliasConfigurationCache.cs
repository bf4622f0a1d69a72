/*
 * Caches alias rules in front of a rule service. GetItem tags each rule with a per-rule segment,
 * Segment:Jallavik:UrlAliasing:Rule:ID:{id}, which is the same segment that UrlRequestManagerCache
 * puts on alias lookups made from that rule, so the write methods invalidate it to drop both the
 * rule and the aliases built from it. Add and Update also clear the NonAlias segment, and
 * DisableAll clears the whole UrlAliasing segment, because cached "no alias" answers can change
 * when rules change. Both GetList overloads cache lists under KeyPrefix, and the criteria overload
 * also stores the paging total.
 */
namespace Jallavik.Cms.BusinessObjects.Caching.Settings.UrlAliasing
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using System.Collections.Generic;

    public class UrlAliasConfigurationCache
        : CacheService<IAliasRuleManager>, IAliasRuleManager
    {
        public UrlAliasConfigurationCache()
        {
        }

        public UrlAliasConfigurationCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public UrlAliasConfigurationCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        protected override string KeyPrefix
        {
            get
            {
                return "urlAliasConfigData:";
            }
        }

        public AliasRuleData Add(AliasRuleData data)
        {
            // A new rule can give an alias to URLs cached as having none, so those cached answers
            // are dropped.
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            return base.Service.Add(data);
        }

        public AliasRuleData Update(AliasRuleData data)
        {
            data = base.Service.Update(data);

            // This clears the rule's own entry first, then its segment, which reaches the alias
            // lookups tagged with this rule.
            base.CacheManager.Invalidate(this.GetCacheKey(data.Id));
            this.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", data.Id));
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            return data;
        }

        /// <summary>
        /// Delets the alias configuration by ID
        /// </summary>
        /// <param name="ConfigId">Configuration Id</param>
        public void Delete(long ConfigId)
        {
            base.Service.Delete(ConfigId);

            base.CacheManager.Invalidate(this.GetCacheKey(ConfigId));
            this.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", ConfigId));
            
        }

        /// <summary>
        /// Delete aliases for this configuration.
        /// </summary>
        public void DeleteAliases(long ConfigId)
        {
            // Only the rule's segment is cleared; this drops the alias lookups made from the rule
            // and also the rule's own entry, because GetItem tagged it with the same segment.
            base.Service.DeleteAliases(ConfigId);
            this.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", ConfigId));
            
        }

        /// <summary>
        /// Disables aliases related to this configuration.
        /// </summary>
        public void DisableAliases(long ConfigId)
        {
            base.Service.DisableAliases(ConfigId);
            this.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", ConfigId));
           
        }

        /// <summary>
        /// Enables aliases related to this configuration
        /// </summary>
        public void EnableAliases(long ConfigId)
        {
            base.Service.EnableAliases(ConfigId);
            this.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", ConfigId));

        }

        /// <summary>
        /// Gets an alias configuration for the given ID.
        /// </summary>
        /// <param name="ConfigId">Configuration Id</param>
        /// <returns>AliasRuleData object</returns>
        public AliasRuleData GetItem(long ConfigId)
        {
            string key = this.GetCacheKey(ConfigId);

            AliasRuleData data = base[key] as AliasRuleData;
            if (null == data)
            {
                data = base.Service.GetItem(ConfigId);
                string[] segmentkeys = new string[] { "Segment:Jallavik", "Segment:Jallavik:UrlAliasing", string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", ConfigId) };
                base.CacheItem(key, data, segmentkeys);
            }

            return data;
        }

        public List<AliasRuleData> GetList(AliasRuleCriteria criteria)
        {
            string key = base.GetCacheKey(criteria);
            List<AliasRuleData> cachedList = base.GetCachedList<AliasRuleData>(key);

            string totalRecKey = base.GetPagingInfoTotalRecordsCacheKey(criteria);
            if (null == cachedList)
            {
                cachedList = base.Service.GetList(criteria);
                base.CacheList(cachedList, key, KeyPrefix);

                // As in GetList of the smart form cache, a zero total is not stored, and a cache
                // hit only raises the caller's total to a larger cached one.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    base.CacheItem(totalRecKey, criteria.PagingInfo);
                }
            }
            else
            {
                PagingInfo pagingInfo = base.GetCachedPagingInfo(totalRecKey);
                if (null != pagingInfo && pagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords)
                {
                    criteria.PagingInfo.TotalRecords = pagingInfo.TotalRecords;
                }
            }

            return cachedList;
        }

        public List<AliasRuleData> GetList(long SourceId, EkEnumeration.AliasRuleType type, long siteId, int languageId)
        {
            // The parts are joined without separators: SourceId 12, a type whose ToString() is T,
            // siteId 3 and languageId 1033 give "urlAliasConfigData:12T31033".
            string key = KeyPrefix + SourceId.ToString() + type.ToString() + siteId.ToString() + languageId.ToString();
            List<AliasRuleData> cachedList = base.GetCachedList<AliasRuleData>(key);

            if (null == cachedList)
            {
                cachedList = base.Service.GetList(SourceId, type, siteId, languageId);
                base.CacheList(cachedList, key, KeyPrefix);
            }

            return cachedList;
        }

        public void DisableAll()
        {
            base.Service.DisableAll();
            // Clears the widest alias segment, which both GetItem entries and alias lookups carry.
            this.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing");
        }
    }
}
