/*
 * Manages stored URL redirects: add, update, delete, single and list reads, and target lookup for
 * an incoming URL. Every write and read first checks that URL redirects are enabled in the alias
 * settings. Writes also require author permissions and a pass from the redirect data validator for
 * the matching CRUD mode. Each write goes through the lazily built data access object, runs the
 * configured strategy hooks before and after the save, then clears the non-alias cache segment.
 * The strategy list is static, so all instances share it.
 */
#region using
using System;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Dal;
using Jallavik.Cms.Caching;
using System.Configuration;
using System.ServiceModel.Configuration;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Extensibility;
#endregion

namespace Jallavik.Cms.Settings.UrlAliasing
{
    /// <summary>
    /// RequestInformation comes from the CmsBusinessObject base. Every settings lookup, permission
    /// check, validator and data access object below is built from it.
    /// </summary>
    public class RedirectProvider : CmsBusinessObject , IRedirectManager
    {
        #region ctor
        /// <summary>
        /// Kept private so callers cannot build an instance outside this class without request
        /// information.
        /// </summary>
        private RedirectProvider() {}
        public RedirectProvider(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Built on first use by the RedirectDal property and then reused for the life of this
        /// instance.
        /// </summary>
        private RedirectDal _RedirectDal;
        /// <summary>
        /// Static, so it is loaded once and shared by every RedirectProvider in the process.
        /// </summary>
        private static List<UrlAliasingStrategy> _strategies;
        /// <summary>
        /// Created per instance. Each successful write uses it to drop the non-alias cache segment.
        /// </summary>
        public ICacheManager cachemanager = ObjectFactory.GetCacheManager();

        private RedirectDal RedirectDal
        {
            // Lazy creation means constructing the provider does no data access setup until a read
            // or write needs it.
            get
            {
                if (_RedirectDal == null)
                {
                    _RedirectDal = new RedirectDal(RequestInformation);
                }
                    
                return _RedirectDal;
            }                
        }
        #endregion

        #region Configuration
        private static List<UrlAliasingStrategy> Strategies
        {
            // The list is read from ObjectFactory under the "UrlAliasing" key the first time a
            // hook fires. Later calls reuse that same list.
            get
            {
                if (_strategies == null)
                {
                    _strategies = ObjectFactory.GetStrategyList<UrlAliasingStrategy>("UrlAliasing");
                }

                return _strategies;
            }
        }
        #endregion

        /// <summary>
        /// When any of the three checks fails, nothing is saved, no hook runs, and the input object
        /// is returned unchanged.
        /// </summary>
        public RedirectData Add(RedirectData data)
        {
            if (Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation).Get().IsURLRedirectEnabled
                && Utilities.HasAuthorPermissions(RequestInformation)
                && ObjectFactory.GetRedirectDataValidator(RequestInformation).validate(data, EkEnumeration.CRUDMode.add))
            {
                // Leading slashes are removed so source URLs are stored without them, for example
                // "//old/page" becomes "old/page". Trailing slashes are kept.
                char[] charsToTrim = { '/' };
                data.SourceURL = data.SourceURL.TrimStart(charsToTrim);
                // A strategy that throws in the before-hook stops the save, because the exception
                // leaves the method before RedirectDal.Save is reached.
                this.OnBeforeAddRedirect(data);
                RedirectDal.Save(data);
                this.OnAfterAddRedirect(data);
                // Runs only after a successful save, so cached entries in this segment are rebuilt
                // from the new data.
                this.cachemanager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            }
            return data;
        }

        public RedirectData Update(RedirectData data)
        {
            if (Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation).Get().IsURLRedirectEnabled
                && Utilities.HasAuthorPermissions(RequestInformation)
                && ObjectFactory.GetRedirectDataValidator(RequestInformation).validate(data, EkEnumeration.CRUDMode.Update))
            {
                // The stored row is read first so the incoming Active flag can be compared with
                // the saved one. If GetItem returns null, both flags below stay false.
                var currentRedirectData = GetItem(data.Id);
                // Example: stored Active false and incoming true sets isChanged. Stored true and
                // incoming false sets isDisabled. Equal flags set neither.
                var isChanged = currentRedirectData != null && (currentRedirectData.Active) != data.Active && (data.Active);
                var isDisabled = currentRedirectData != null && (currentRedirectData.Active) != data.Active && (!data.Active);

                char[] charsToTrim = { '/' };
                data.SourceURL = data.SourceURL.TrimStart(charsToTrim);
                // Exactly one of the three branches runs, so the row is saved once with either the
                // enable, disable or plain update hooks.
                if (isChanged)
                {
                    this.OnBeforeEnableRedirect(data);
                    RedirectDal.Save(data);
                    this.OnAfterEnableRedirect(data);
                }
                if (isDisabled)
                {
                    this.OnBeforeDisableRedirect(data);
                    RedirectDal.Save(data);
                    this.OnAfterDisableRedirect(data);
                }
                // Also covers the case where the stored row was not found, which falls through to
                // the ordinary update hooks.
                if (!isChanged && !isDisabled)
                {
                    this.OnBeforeUpdateRedirect(data);
                    RedirectDal.Save(data);
                    this.OnAfterUpdateRedirect(data);
                }                
                this.cachemanager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            }
            return data;
        }

        public void Delete(long RedirectId)
        {
            if (Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation).Get().IsURLRedirectEnabled
                && Utilities.HasAuthorPermissions(RequestInformation))
            {  
                // The row is loaded through the redirect manager from ObjectFactory, not through
                // this instance. The validator can then check the full record before anything is
                // removed.
                var data = Jallavik.Cms.ObjectFactory.GetRedirectManager(RequestInformation).GetItem(RedirectId);
                if (ObjectFactory.GetRedirectDataValidator(RequestInformation).validate(data, EkEnumeration.CRUDMode.Delete))
                {
                    this.OnBeforeDeleteRedirect(data);
                    // The before and after hooks receive the loaded record, but the data access
                    // object deletes by id only.
                    RedirectDal.Delete(RedirectId);
                    this.OnAfterDeleteRedirect(data);
                    this.cachemanager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
                }
            }
        }

        /// <summary>
        /// Removes every redirect without calling the validator or any strategy.
        /// </summary>
        public void DeleteAll()
        {
            if (Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation).Get().IsURLRedirectEnabled
                && Utilities.HasAuthorPermissions(RequestInformation))
            {
                RedirectDal.DeleteAll();
                this.cachemanager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            }
        }

        /// <summary>
        /// The site id comes from the URL's host, and only that site's redirects are searched. When
        /// redirects are disabled for that site, an empty RedirectData is returned rather than
        /// null.
        /// </summary>
        public RedirectData GetTarget(Uri url)
        {
            long siteID = Utilities.GetSiteId(Utilities.GetHost(url));
            string urlAlias = Utilities.GetAliasPart(url, true);
            // Settings are read for the URL's site here, unlike the other methods, which call
            // Get() without a site id.
            AliasSettings asm = Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation).Get(siteID);
            RedirectData retData = new RedirectData();
            if (asm.IsURLRedirectEnabled)
            {
                retData = RedirectDal.GetTarget(urlAlias, siteID);
            }
            return retData;
        }

        /// <summary>
        /// Returns an empty RedirectData when redirects are disabled. Returns null when the
        /// validator refuses the fetch, so callers must handle both.
        /// </summary>
        public RedirectData GetItem(long RedirectId)
        {
            AliasSettings asm = Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation).Get();
            RedirectData retData = new RedirectData();
            if (asm.IsURLRedirectEnabled)
            {
                retData = RedirectDal.GetItem(RedirectId);
                if (!ObjectFactory.GetRedirectDataValidator(RequestInformation).validate(retData, EkEnumeration.CRUDMode.fetch))
                {
                    retData = null;
                }
            }
            return retData;
        }

        /// <summary>
        /// Returns an empty list, never null, when redirects are disabled. Otherwise the criteria
        /// go straight to the data access object.
        /// </summary>
        public List<RedirectData> GetList(RedirectCriteria criteria)
        {
            AliasSettings asm = Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation).Get();
            List<RedirectData> retProvidersList = new List<RedirectData>();
            if (asm.IsURLRedirectEnabled)
            {
                retProvidersList = RedirectDal.GetList(criteria);
            }
            return retProvidersList;
        }

        #region Event Handlers

        /// <summary>
        /// Each hook method calls its matching strategy method on every strategy in list order,
        /// with a fresh CmsEventArgs for each call. An exception from one strategy skips the
        /// strategies after it.
        /// </summary>
        private void OnBeforeAddRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnBeforeAddRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnAfterAddRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnAfterAddRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnBeforeUpdateRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnBeforeUpdateRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnAfterUpdateRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnAfterUpdateRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnBeforeDeleteRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnBeforeDeleteRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnAfterDeleteRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnAfterDeleteRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnBeforeEnableRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnBeforeEnableRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnAfterEnableRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnAfterEnableRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnBeforeDisableRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnBeforeDisableRedirectData(data, new CmsEventArgs());
            }
        }

        private void OnAfterDisableRedirect(RedirectData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnAfterDisableRedirectData(data, new CmsEventArgs());
            }
        }

        #endregion
    }
}
