/*
 * Manages custom property values attached to CMS objects by forwarding each call to an
 * ICustomPropertyObject. That service is created on first use from RequestInformation and then
 * cached. A single value is addressed by object id, language, object type and property id
 * together, while listing uses the first three plus paging. No exception handling is added here,
 * so service failures propagate unchanged.
 */
using System;
using System.Collections.Generic;


using Jallavik.Cms.Common;
using Jallavik.Cms.Core.CustomProperty;

namespace Jallavik.Cms.Framework.Core.CustomProperty
{
    /// <summary>
    /// Obsolete and hidden from editor completion; the attribute message names the replacement
    /// type.
    /// </summary>
    [System.Obsolete("Use Jallavik.Cms.Framework.Settings.CustomPropertyObject"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class CustomPropertyObject : CmsApi<CustomPropertyObject>
    {
        #region Declarations

        /// <summary>
        /// Backing field for GetInstance, null until first use.
        /// </summary>
        private ICustomPropertyObject _ICustomPropertyObject;

        #endregion

        #region Constructors

        public CustomPropertyObject()
        {
        }

        public CustomPropertyObject(EkEnumeration.ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Accessors

        private ICustomPropertyObject GetInstance
        {
            get
            {
                // Created once per instance on first access and reused by every later call.
                if (_ICustomPropertyObject == null)
                {
                    _ICustomPropertyObject = ObjectFactory.GetCustomPropertyObject(this.RequestInformation);
                }
                return _ICustomPropertyObject;
            }
        }

        #endregion

        /// <summary>
        /// GetItem and Delete share this four-part key, and both forward it in the same order.
        /// </summary>
        public CustomPropertyObjectData GetItem(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            return GetInstance.GetItem(objectId, languageId, cmsObjectType, propertyId);
        }

        /// <summary>
        /// Lists the property values for one object in one language and object type, paged by the
        /// supplied PagingInfo.
        /// </summary>
        public List<CustomPropertyObjectData> GetList(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, PagingInfo paging)
        {
            return GetInstance.GetList(objectId, languageId, cmsObjectType, paging);
        }

        public void Add(CustomPropertyObjectData data)
        {
            GetInstance.Add(data);
        }

        public void Update(CustomPropertyObjectData data)
        {
            GetInstance.Update(data);
        }

        public void Delete(long objectId, int languageId, EkEnumeration.CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            GetInstance.Delete(objectId, languageId, cmsObjectType, propertyId);
        }
    }
}
