/*
 * Manages regular-expression URL alias records through an IRegExAliasManager service, and resolves
 * an alias and host to a target string. The service is created from ObjectFactory with this
 * object's RequestInformation on first use and kept for later calls. Each public method, including
 * GetTarget and ClearCache, logs any exception through EkException and then rethrows it, so
 * callers still see the failure.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Settings.UrlAliasing
{
    public class RegExAliasManager : CmsApi<RegExAliasManager>
    {
        #region Constructors

        public RegExAliasManager()
        {
        }

        public RegExAliasManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        protected IRegExAliasManager RegExAliasManagerService
        {
            get
            {
                // The factory runs only while the field is null; after that, the cached instance
                // is returned.
                return _regExAliasManager ?? (_regExAliasManager = ObjectFactory.GetRegExAliasManager(this.RequestInformation));
            }
        }

        private IRegExAliasManager _regExAliasManager;
        #endregion

        public UrlAliasRegExData Add(UrlAliasRegExData data)
        {
            try
            {
                return RegExAliasManagerService.Add(data);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw preserves the original stack trace after logging.
                throw;
            }
        }

        public UrlAliasRegExData Update(UrlAliasRegExData data)
        {
            try
            {
                return RegExAliasManagerService.Update(data);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                RegExAliasManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public UrlAliasRegExData GetItem(long id)
        {
            try
            {
                return RegExAliasManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public List<UrlAliasRegExData> GetList(RegExAliasCriteria criteria)
        {
            try
            {
                return RegExAliasManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Both strings go to the service unchanged, and the target string is returned exactly as
        /// the service gives it, with no null check here.
        /// </summary>
        public string GetTarget(string urlAlias, string host)
        {
            try
            {
                return RegExAliasManagerService.GetTarget(urlAlias, host);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Forwards to the service's ClearCache with no arguments; unlike
        /// AliasSettingsManager.ClearCache, no segment key is taken.
        /// </summary>
        public void ClearCache()
        {
            try
            {
                RegExAliasManagerService.ClearCache();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
