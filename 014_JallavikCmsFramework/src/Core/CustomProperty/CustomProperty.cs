/*
 * Exposes custom property definitions by forwarding each call to an ICustomProperty that is
 * created on first use from RequestInformation and then cached. The calls cover fetching, listing
 * by language or object type, listing translated and untranslated languages, adding, updating and
 * deleting. Unlike the content and folder wrappers, none of these methods log, so exceptions from
 * the service reach the caller directly.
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
    [System.Obsolete("Use Jallavik.Cms.Framework.Settings.TaxonomyCustomPropertyManager"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class CustomProperty : CmsApi<CustomProperty>
    {
        #region Declarations

        /// <summary>
        /// Backing field for GetInstance; it stays null until the first method call.
        /// </summary>
        private ICustomProperty _ICustomProperty;

        #endregion

        #region Constructors

        public CustomProperty()
        {
        }

        public CustomProperty(EkEnumeration.ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Accessors

        private ICustomProperty GetInstance
        {
            get
            {
                // The service is created on first access and reused afterwards, so every call on
                // one instance goes to the same service object.
                if (_ICustomProperty == null)
                {
                    _ICustomProperty = ObjectFactory.GetCustomProperty(this.RequestInformation);
                }
                return _ICustomProperty;
            }
        }

        #endregion

        public CustomPropertyData GetItem(long propertyId, int languageId)
        {
            return GetInstance.GetItem(propertyId, languageId);
        }

        /// <summary>
        /// Forwards only the language and paging; the overload below adds an object type argument.
        /// </summary>
        public List<CustomPropertyData> GetList(int languageId, PagingInfo paging)
        {
            return GetInstance.GetList(languageId, paging);
        }

        public List<CustomPropertyData> GetList(EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId, PagingInfo paging)
        {
            return GetInstance.GetList(cmsObjectType, languageId, paging);
        }

        /// <summary>
        /// Both translation lookups take only the property id and return the service's list of
        /// LanguageData unchanged.
        /// </summary>
        public List<LanguageData> GetListNonTranslated(long propertyId)
        {
            return GetInstance.GetListNonTranslated(propertyId);
        }

        public List<LanguageData> GetListTranslated(long propertyId)
        {
            return GetInstance.GetListTranslated(propertyId);
        }

        public void Add(CustomPropertyData data)
        {
            GetInstance.Add(data);
        }

        public void Update(CustomPropertyData data)
        {
            GetInstance.Update(data);
        }

        /// <summary>
        /// Takes the language as well as the id, and forwards both to the service.
        /// </summary>
        public void Delete(long propertyId, int languageId)
        {
            GetInstance.Delete(propertyId, languageId);
        }
    }
}
