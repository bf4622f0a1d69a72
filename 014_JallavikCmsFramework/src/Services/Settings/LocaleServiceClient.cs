/*
 * Forwards ILocaleManager calls for locales to the LocaleService.svc endpoint through the
 * inherited ServiceInstance. Each service call is wrapped in try with CloseService in finally, so
 * the close runs on return and on exceptions. Unlike the other clients, the ref-based list member
 * hands the ref straight to the service. The base-typed GetList copies only TotalRecords back, and
 * the public GetList does no service work itself but goes through the interface. Locale ids here
 * are int, not long.
 */
using System.Collections.Generic;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using System.Globalization;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class LocaleServiceClient : ServiceClient<ILocaleManager>, ILocaleManager
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public LocaleServiceClient()
            : base("LocaleService.svc")
        {
        }
        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and adds the authentication
        /// token.
        /// </summary>
        public LocaleServiceClient(string authenticationToken)
            : base("LocaleService.svc", authenticationToken)
        {
        }


        public LocaleData Add(LocaleData data)
        {
            try
            {
                LocaleData result = ServiceInstance.Add(data);
                // Copies the service-assigned Id onto the caller's data object; a null result
                // throws here, and CloseService still runs.
                data.Id = result.Id;
                return result;
            }
            finally
            {
                CloseService();
            }
        }

        public LocaleData Update(LocaleData data)
        {
            try
            {
                return ServiceInstance.Update(data);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Locale ids are int, so Delete and GetItem take int, not the long used by the other
        /// clients.
        /// </summary>
        public void Delete(int id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        public LocaleData GetItem(int id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        public List<LocaleData> GetList(LocaleCriteria criteria)
        {
            // Makes no service call and calls no CloseService itself. It hands criteria to the
            // ILocaleManager.GetList overload the interface resolves for a LocaleCriteria
            // argument, and that member does the service work.
            return ((ILocaleManager)this).GetList(criteria);
        }

        /// <summary>
        /// Explicit ref-based contract. The criteria is passed to the service by reference as given.
        /// </summary>
        List<LocaleData> ILocaleManager.GetListRef(ref Criteria<LocaleProperty> criteria)
        {
            try
            {
                // Because the ref is forwarded as is, a criteria object the service sends back
                // replaces the caller's variable, not just its TotalRecords.
                return ServiceInstance.GetListRef(ref criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Base-typed GetList from the interface. Only TotalRecords is copied back to the caller.
        /// </summary>
        List<LocaleData> ILocaleManager.GetList(Criteria<LocaleProperty> criteria)
        {
            try
            {
                Criteria<LocaleProperty> criterion = criteria;
                // Passing the local criterion keeps the caller's variable from being reassigned.
                // Both the caller's criteria and the returned one need a non-null PagingInfo for
                // the copy that follows.
                List<LocaleData> result = ServiceInstance.GetListRef(ref criterion);
                criteria.PagingInfo.TotalRecords = criterion.PagingInfo.TotalRecords;

                return result;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Both the list and the id are sent to the service, so the search runs remotely rather
        /// than over the list in this process.
        /// </summary>
        public LocaleData FindLocale(List<LocaleData> list, int id)
        {
            try
            {
                return ServiceInstance.FindLocale(list, id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Get an enabled locale.
        /// </summary>
        /// <param name="id">Id of the locale</param>
        /// <returns>LocaleData</returns>
        public LocaleData GetEnabledLocale(int id)
        {
            try
            {
                return ServiceInstance.GetEnabledLocale(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Get the enabled locales
        /// </summary>
        /// <returns>List of locales</returns>
        public List<LocaleData> GetEnabledLocales()
        {
            try
            {
                return ServiceInstance.GetEnabledLocales();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Overload that sends a list of ids to the service, unlike the parameterless version.
        /// </summary>
        public List<LocaleData> GetEnabledLocales(List<int> ids)
        {
            try
            {
                return ServiceInstance.GetEnabledLocales(ids);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The int culture value is passed through unchanged, and the CultureInfo is built by the
        /// service call, not here.
        /// </summary>
        public CultureInfo GetCultureByJallavik(int culture)
        {
            try
            {
                return ServiceInstance.GetCultureByJallavik(culture);
            }
            finally
            {
                CloseService();
            }
        }

        public bool IsLocaleUsed(int id)
        {
            try
            {
                return ServiceInstance.IsLocaleUsed(id);
            }
            finally
            {
                CloseService();
            }
        }

        public bool IsFallbackLocale(int id)
        {
            try
            {
                return ServiceInstance.IsFallbackLocale(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Both ids go to the service as given; the returned int comes from the service, and no
        /// fallback is applied in this client.
        /// </summary>
        public int GetContentLanguage(long contentId, int preferredLanguageId)
        {
            try
            {
                return ServiceInstance.GetContentLanguage(contentId, preferredLanguageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }
    }
}
