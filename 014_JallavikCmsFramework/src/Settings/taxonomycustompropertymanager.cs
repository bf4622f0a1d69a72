#region Using

using System.Collections.Generic;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Framework.Settings
{
    /// <summary>
    /// Unlike the other managers in this folder, these methods have no try/catch, so service
    /// exceptions reach the caller without being logged here.
    /// </summary>
    public class TaxonomyCustomPropertyManager : CmsApi<TaxonomyCustomPropertyManager>
    {
        #region Constructors
        public TaxonomyCustomPropertyManager() { }
        public TaxonomyCustomPropertyManager(ApiAccessMode mode): base(mode) { }
        #endregion

        #region Properties

        private Jallavik.Cms.Core.CustomProperty.ICustomProperty _ICustomProperty;
        /// <summary>
        /// Lazily creates the custom property service from RequestInformation and keeps it for
        /// later calls.
        /// </summary>
        private Jallavik.Cms.Core.CustomProperty.ICustomProperty GetInstance
        {
            get
            {
                if (_ICustomProperty == null)
                {
                    _ICustomProperty = ObjectFactory.GetCustomProperty(RequestInformation);
                }

                return _ICustomProperty;
            }
        }
        #endregion

        #region Get
        #region GetItem

        /// <summary>
        /// Gets a single Jallavik.Cms.Common.CustomPropertyData object with the given unique id
        /// </summary>
        /// <param name="propertyId"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public Common.CustomPropertyData GetItem(long propertyId, int languageId)
        {

            // Both the id and the language take part in the lookup, so each translation is fetched
            // separately.
            return GetInstance.GetItem(propertyId, languageId);
        }
        #endregion


        #region GetList

        /// <summary>
        /// Gets a list of Jallavik.Cms.Common.CustomPropertyData objects
        /// </summary>
        /// <param name="languageId"></param>
        /// <param name="paging"></param>
        /// <returns></returns>
        public List<Common.CustomPropertyData> GetList(int languageId, PagingInfo paging)
        {

            return GetInstance.GetList(languageId, paging);
        }

        /// <summary>
        /// Gets a list of Jallavik.Cms.Common.CustomPropertyData objects
        /// </summary>
        /// <param name="cmsObjectType"></param>
        /// <param name="languageId"></param>
        /// <param name="paging"></param>
        /// <returns></returns>
        public List<Common.CustomPropertyData> GetList(Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType cmsObjectType, int languageId, PagingInfo paging)
        {

            // This overload also filters by the kind of object the property applies to.
            return GetInstance.GetList(cmsObjectType, languageId, paging);
        }


        /// <summary>
        /// Gets a list of available language data not yet translated
        /// </summary>
        /// <param name="propertyId"></param>
        /// <returns></returns>
        public List<LanguageData> GetListNonTranslated(long propertyId)
        {
            // Returns the languages that have no translation of this property yet;
            // GetListTranslated returns the other side.
            return GetInstance.GetListNonTranslated(propertyId);
        }

        /// <summary>
        /// Gets a list of languages that the given CustomProperty has been translated
        /// </summary>
        /// <param name="propertyId"></param>
        /// <returns></returns>
        public List<LanguageData> GetListTranslated(long propertyId)
        {
            return GetInstance.GetListTranslated(propertyId);
        }
        #endregion
        #endregion


        #region Add

        public Common.CustomPropertyData Add(Common.CustomPropertyData data)
        {
            return GetInstance.Add(data);
        }
        #endregion

        #region Update
        public Common.CustomPropertyData Update(Common.CustomPropertyData data)
        {
            return GetInstance.Update(data);
        }
        #endregion

        #region Delete

        /// <summary>
        /// Takes a language as well as the id, so it may remove just one translation rather than
        /// the whole property.
        /// </summary>
        public void Delete(long propertyId, int languageId)
        {
            GetInstance.Delete(propertyId, languageId);
        }
        #endregion
    }
}
