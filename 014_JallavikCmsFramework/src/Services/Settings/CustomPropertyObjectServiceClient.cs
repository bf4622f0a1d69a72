using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;
using Jallavik.Cms.Core.CustomProperty;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    /// <summary>
    /// Enhanced Service Client for Custom Property Object.
    /// </summary>
    public class CustomPropertyObjectServiceClient : ServiceClient<ICustomPropertyObject>, ICustomPropertyObject
    {
        /// <summary>
        /// Parameterless constructor used by Unity; it targets CustomPropertyObjectService.svc.
        /// </summary>
        [InjectionConstructor]
        public CustomPropertyObjectServiceClient()
            : base("CustomPropertyObjectService.svc")
        {
        }

        public CustomPropertyObjectServiceClient(string authenticationToken)
            : base("CustomPropertyObjectService.svc", authenticationToken)
        {
        }

        #region Add

        /// <summary>
        /// Adds the specified object.
        /// </summary>
        /// <param name="objectData">The object being added.</param>
        /// <returns>The added object.</returns>
        public CustomPropertyObjectData Add(CustomPropertyObjectData objectData)
        {
            try
            {
                return this.ServiceInstance.Add( objectData );
            }
            finally
            {
                this.CloseService();
            }
        }
        #endregion

        #region Update

        /// <summary>
        /// Updates the specified custom property object.
        /// </summary>
        /// <param name="objectData">The object being updated.</param>
        /// <returns>The updated object.</returns>
        public CustomPropertyObjectData Update(CustomPropertyObjectData objectData)
        {
            try
            {
                return this.ServiceInstance.Update( objectData );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion

        #region Delete

        /// <summary>
        /// Remove the specified object based on the identifier.
        /// </summary>
        /// <param name="objectId">The id of the object to be removed.</param>
        /// <param name="languageId">The language that the property object is in</param>
        /// <param name="cmsObjectType">The object type that the property is attached with</param>
        /// <param name="propertyId">The id of the property to be removed.</param>
        public void Delete(long objectId, int languageId, Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            try
            {
                // A property object is found by four keys together: object id, language, CMS
                // object type and property id.
                this.ServiceInstance.Delete( objectId, languageId, cmsObjectType, propertyId );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion

        #region GetItem

        /// <summary>
        /// Retrieve the specified object based on the identifier.
        /// </summary>
        /// <param name="objectId">The id of the object to be retrieved.</param>
        /// <param name="languageId">The language that the property object is in</param>
        /// <param name="cmsObjectType">The object type that the property is attached with</param>
        /// <param name="propertyId">The id of the property to be retrieved.</param>
        /// <returns>The matching custom property object.</returns>
        public CustomPropertyObjectData GetItem(long objectId, int languageId, Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            try
            {
                // Uses the same four keys as Delete to find a single property object.
                return this.ServiceInstance.GetItem( objectId, languageId, cmsObjectType, propertyId );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion


        #region GetList

        /// <summary>
        /// GetList returns the custom property objects of the specified object.
        /// </summary>
        /// <param name="objectId">The identifier of the object</param>
        /// <param name="languageId">The language that the object is in</param>
        /// <param name="cmsObjectType">The object type of the id being passed (content, template, etc)</param>
        /// <param name="paging">Paging data used for paging the results.</param>
        /// <returns>List of custom property objects</returns>
        public List<CustomPropertyObjectData> GetList(long objectId, int languageId, Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, PagingInfo paging)
        {
            try
            {
                // The paging object is passed as it is, and no total is copied back here, unlike
                // the criteria-based lists.
                return this.ServiceInstance.GetList( objectId, languageId, cmsObjectType, paging );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion

        #region ICmsObject

        /// <summary>
        /// Maps ICmsObject.RequestInformation to the base class property.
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

        #endregion ICmsObject
    }
}
