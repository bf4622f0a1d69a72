/*
 * Provides locale records by forwarding each call to an ILocaleManager that is created lazily from
 * RequestInformation. The calls cover adding, updating, deleting, fetching and listing locales,
 * plus enabled-locale queries and usage checks. Every method wraps its service call in the same
 * try/catch. That block logs the exception with EkException.LogException and rethrows it with its
 * original stack. Locale ids here are int rather than the long ids used by the content and folder
 * wrappers.
 */
using System;
using System.Collections.Generic;

using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Framework.Localization
{
    /// <summary>
    /// Obsolete and hidden from editor completion; the attribute message names the replacement
    /// type.
    /// </summary>
    [System.Obsolete("Use Jallavik.Cms.Framework.Settings.LocaleManager"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class LocaleManager : CmsApi<LocaleManager>
    {
        /// <summary>
        /// Locale Service
        /// </summary>
        private ILocaleManager service;

        #region Constructors

        public LocaleManager()
        {
        }


        public LocaleManager(EkEnumeration.ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public

        #region Properties

        /// <summary>
        /// Gets the locale manager service.
        /// </summary>
        protected ILocaleManager Service
        {
            get
            {
                // Lazy creation: the first access calls ObjectFactory, and the result is reused
                // for the rest of this instance's life.
                if (this.service == null)
                {
                    this.service = ObjectFactory.GetLocaleManager(this.RequestInformation);
                }

                return this.service;
            }
        }

        #endregion

        #region Methods

        public void Add(LocaleData data)
        {
            try
            {
                this.Service.Add(data);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // Rethrow after logging keeps the caller's view of the failure unchanged; all
                // methods below follow this pattern.
                throw;
            }
        }

        public void Update(LocaleData data)
        {
            try
            {
                this.Service.Update(data);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(int id)
        {
            try
            {
                this.Service.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public LocaleData GetItem(int id)
        {
            try
            {
                return this.Service.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<LocaleData> GetList(Criteria<LocaleProperty> criteria)
        {
            try
            {
                return this.Service.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Passes the caller's own list and the id straight to the service; this method loads no
        /// locales itself.
        /// </summary>
        public LocaleData FindLocale(List<LocaleData> list, int id)
        {
            try
            {
                return this.Service.FindLocale(list, id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Single-id form of the enabled-locale lookup; the result comes straight from the service.
        /// </summary>
        public LocaleData GetEnabledLocale(int id)
        {
            try
            {
                return Service.GetEnabledLocale(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The parameterless overload takes no ids, while the overload below restricts the call to
        /// the given ids.
        /// </summary>
        public List<LocaleData> GetEnabledLocales()
        {
            try
            {
                return Service.GetEnabledLocales();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<LocaleData> GetEnabledLocales(List<int> ids)
        {
            try
            {
                // The ids list is forwarded as given; this wrapper does not check it for null or
                // duplicates.
                return Service.GetEnabledLocales(ids);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public bool IsLocaleUsed(int id)
        {
            try
            {
                // Returns the service's answer directly, with no caching, so each call goes back
                // to the service.
                return Service.IsLocaleUsed(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public bool IsFallbackLocale(int id)
        {
            try
            {
                // Same shape as IsLocaleUsed: a single int id forwarded, and a bool returned
                // unchanged.
                return Service.IsFallbackLocale(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion

        #endregion
    }
}
