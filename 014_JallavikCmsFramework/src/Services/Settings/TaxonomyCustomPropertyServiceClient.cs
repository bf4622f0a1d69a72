/*
 * Implements ICustomProperty on the client side for taxonomy custom properties. It forwards every
 * operation to TaxonomyCustomPropertyService.svc through the base ServiceInstance and calls
 * CloseService in a finally block after each call. Lookups work either by numeric id or by name
 * together with an object type, and always for a given language. Add copies the new PropertyId
 * onto the caller's object. The list methods pass the caller's PagingInfo straight to the service.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Core.CustomProperty;
using Jallavik.Cms.Instrumentation;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class TaxonomyCustomPropertyServiceClient : ServiceClient<ICustomProperty>, ICustomProperty, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity uses this constructor; no authentication token is supplied.
        /// </summary>
        [InjectionConstructor]
        public TaxonomyCustomPropertyServiceClient() : base("TaxonomyCustomPropertyService.svc")
        {
        }

        public TaxonomyCustomPropertyServiceClient(string authenticationToken)
            : base("TaxonomyCustomPropertyService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// This overload finds a property by its id for one language.
        /// </summary>
        public CustomPropertyData GetItem(long propertyId, int languageId)
        {
            try
            {
                return ServiceInstance.GetItem(propertyId, languageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// This overload finds a property by name, which needs the language and the CMS object type
        /// to narrow the match.
        /// </summary>
        public CustomPropertyData GetItem(string propertyName, int languageId,
            EkEnumeration.CustomPropertyObjectType cmsObjectType)
        {
            try
            {
                return ServiceInstance.GetItem(propertyName, languageId, cmsObjectType);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// paging is forwarded as the caller's object, and this client does not read or change it.
        /// </summary>
        public List<CustomPropertyData> GetList(int languageId, PagingInfo paging)
        {
            try
            {
                return ServiceInstance.GetList(languageId, paging);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Same as the previous list call, with an added filter on the CMS object type.
        /// </summary>
        public List<CustomPropertyData> GetList(EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId,
            PagingInfo paging)
        {
            try
            {
                return ServiceInstance.GetList(cmsObjectType, languageId, paging);
            }
            finally
            {
                CloseService();
            }
        }

        public CustomPropertyData Add(CustomPropertyData data)
        {
            try
            {
                // The service may return a separate object, so its PropertyId is written back onto
                // data for callers that keep the original. A null result would throw here, with
                // CloseService still running in the finally block.
                var result = ServiceInstance.Add(data);
                data.PropertyId = result.PropertyId;
                return result;
            }
            finally
            {
                CloseService();
            }
        }

        public CustomPropertyData Update(CustomPropertyData data)
        {
            try
            {
                // The returned object is passed back as is, and data's fields are not updated from
                // it.
                return ServiceInstance.Update(data);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Deletion needs both propertyId and languageId, which are forwarded together.
        /// </summary>
        public void Delete(long propertyId, int languageId)
        {
            try
            {
                ServiceInstance.Delete(propertyId, languageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The two list-of-enumeration calls report the data types and object types the service
        /// accepts.
        /// </summary>
        public List<EkEnumeration.CustomPropertyItemDataType> GetDataTypeList()
        {
            try
            {
                return ServiceInstance.GetDataTypeList();
            }
            finally
            {
                CloseService();
            }
        }

        public List<EkEnumeration.CustomPropertyObjectType> GetObjectTypeList()
        {
            try
            {
                return ServiceInstance.GetObjectTypeList();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// The translated and non-translated language lists are separate calls for the same
        /// propertyId.
        /// </summary>
        public List<LanguageData> GetListTranslated(long propertyId)
        {
            try
            {
                return ServiceInstance.GetListTranslated(propertyId);
            }
            finally
            {
                CloseService();
            }
        }

        public List<LanguageData> GetListNonTranslated(long propertyId)
        {
            try
            {
                return ServiceInstance.GetListNonTranslated(propertyId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Ties the ICmsObject property to ServiceClient's RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
    }
}
