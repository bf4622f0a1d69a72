/*
 * Manager for locales built on CmsApi, keyed by int ids. On first use it obtains an ILocaleManager
 * from ObjectFactory for the current RequestInformation and caches it. Every member forwards to
 * that service, logs any exception through EkException.LogException and rethrows it with throw;,
 * so callers see the original exception. Besides create, read, update and delete, it offers
 * enabled-locale lookups, a search within a caller-supplied list, a culture lookup, and checks for
 * whether a locale is in use or is a fallback.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Framework.Settings
{
    public class LocaleManager : CmsApi<LocaleManager>
    {
        private ILocaleManager service;

        public LocaleManager() {}
        public LocaleManager(ApiAccessMode mode) : base(mode) {}

        protected ILocaleManager Service
        {
            get
            {
                if (service == null)
                {
                    // Storing and returning in one expression means the first access and later
                    // ones yield the same cached instance, built from RequestInformation at that
                    // moment.
                    return service = ObjectFactory.GetLocaleManager(RequestInformation);
                }
                return service;
            }
        }

        public LocaleData Add(LocaleData data)
        {
            try
            {
                return Service.Add(data);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // The exception is logged here and then rethrown, so handlers further up may log
                // it again.
                throw;
            }
        }

        public LocaleData Update(LocaleData data)
        {
            try
            {
                return Service.Update(data);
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
                Service.Delete(id);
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
                return Service.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<LocaleData> GetList(LocaleCriteria criteria)
        {
            try
            {
                return Service.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The list to search is supplied by the caller and passed through as is; this method does
        /// not load it.
        /// </summary>
        public LocaleData FindLocale(List<LocaleData> list, int id)
        {
            try
            {
                return Service.FindLocale(list, id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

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
        /// The parameterless overload takes no filter, while the overload below narrows the result
        /// to the given ids.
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

        /// <summary>
        /// The id list goes to the service unchanged; an empty or null list is handled however the
        /// service handles it.
        /// </summary>
        public List<LocaleData> GetEnabledLocales(List<int> ids)
        {
            try
            {
                return Service.GetEnabledLocales(ids);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Maps an int culture value to a CultureInfo through the service.
        /// </summary>
        public CultureInfo GetCultureByJallavik(int culture)
        {
            try
            {
                return Service.GetCultureByJallavik(culture);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Both boolean checks are single service calls, and their failures are logged and rethrown
        /// like the rest.
        /// </summary>
        public bool IsLocaleUsed(int id)
        {
            try
            {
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
                return Service.IsFallbackLocale(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

    }
}
