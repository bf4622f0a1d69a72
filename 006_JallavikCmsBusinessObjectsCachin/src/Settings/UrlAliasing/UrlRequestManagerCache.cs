namespace Jallavik.Cms.BusinessObjects.Caching.Settings.UrlAliasing
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using System;

    public class UrlRequestManagerCache
        :CacheService<IUrlRequestManager>, IUrlRequestManager
    {
        public UrlRequestManagerCache()
        {
        }

        public UrlRequestManagerCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        public UrlRequestManagerCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds,expirationType)
        {
        }
        protected override string KeyPrefix
        {
            get
            {
                return "urlAliasMappingData:";
            }
        }

        public AliasData GetTarget(Uri url,long LanguageId)
        {
            string key = KeyPrefix + ":URL:" + url.ToString()+":"+LanguageId;//not using GetCacheKey because it has too many args
            AliasData data = this[key] as AliasData;
            if (null == data)
            {
                data = base.Service.GetTarget(url,LanguageId);
                // A null result and a result with an empty TargetURL are both cached as an empty
                // AliasData.
                if (null == data || string.IsNullOrEmpty(data.TargetURL))
                {
                    // cache an empty object to indicate caching of non aliased object.
                    // *all* aliased objects must clear also the non aliased object cache key.
                    data = new AliasData();
                    base.CacheItem(key, data, new string[] { "Segment:Jallavik", "Segment:Jallavik:UrlAliasing",
                        "Segment:Jallavik:UrlAliasing:NonAlias"});
                }
                else
                {
                    // Found aliases are tagged with their rule id and with their target id, type
                    // and language. Rule changes in UrlAliasConfigurationCache then clear them.
                    CacheItem(key, data, new string[]{"Segment:Jallavik", "Segment:Jallavik:UrlAliasing", string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", data.ConfigurationId),
                    string.Format("Segment:Jallavik:UrlAliasing:AliasData:ObjectId:{0}:ObjectType:{1}:LanguageID:{2}", data.TargetId, data.TargetType, data.LanguageId)});

                }

            }

            if (string.IsNullOrEmpty(data.TargetURL))
            {
                // null indicates we don't have an alias rule for this content.
                //this is used to cache non aliased object.
                return null;
            }

            return data;
        }
    }
}
