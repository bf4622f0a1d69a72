/*
 * Gives access to custom property values attached to CMS objects. It lazily obtains an
 * ICustomPropertyObject from ObjectFactory for the current RequestInformation and caches it.
 * GetItem and Delete address one value by object id, language, object type and property id. No
 * member here logs or catches exceptions.
 */
using System.Collections.Generic;
using Jallavik.Cms.Core.CustomProperty;
using Jallavik.Cms.Common;
using static Jallavik.Cms.Common.EkEnumeration;

namespace Jallavik.Cms.Framework.Settings
{
    public class CustomPropertyObject : CmsApi<CustomPropertyObject>
    {
        private ICustomPropertyObject _ICustomPropertyObject;

        public CustomPropertyObject() {}
        public CustomPropertyObject(ApiAccessMode mode) : base(mode) {}

        private ICustomPropertyObject GetInstance
        {
            get
            {
                if (_ICustomPropertyObject == null)
                {
                    _ICustomPropertyObject = ObjectFactory.GetCustomPropertyObject(RequestInformation);
                }
                return _ICustomPropertyObject;
            }
        }

        /// <summary>
        /// The four arguments together pick one value: the same property on the same object in
        /// another language is a different item.
        /// </summary>
        public CustomPropertyObjectData GetItem(long objectId, int languageId, CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            return GetInstance.GetItem(objectId, languageId, cmsObjectType, propertyId);
        }

        public List<CustomPropertyObjectData> GetList(long objectId, int languageId, CustomPropertyObjectType cmsObjectType, PagingInfo paging)
        {
            return GetInstance.GetList(objectId, languageId, cmsObjectType, paging);
        }

        public CustomPropertyObjectData Add(CustomPropertyObjectData data)
        {
            return GetInstance.Add(data);
        }

        public CustomPropertyObjectData Update(CustomPropertyObjectData data)
        {
            return GetInstance.Update(data);
        }

        public void Delete(long objectId, int languageId, CustomPropertyObjectType cmsObjectType, long propertyId)
        {
            GetInstance.Delete(objectId, languageId, cmsObjectType, propertyId);
        }

    }
}
