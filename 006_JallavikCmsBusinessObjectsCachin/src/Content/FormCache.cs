using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Caching.Content
{
    /// <summary>
    /// Caching methods for the IFormManager
    /// </summary>
    public class FormCache : CacheService<IFormManager>, IFormManager
    {
        #region Constructor

        /// <summary>
        /// Creates a new instance without setting a cache expiration
        /// </summary>
        public FormCache()
        { }

        /// <summary>
        /// Initializes a new instance of the FormCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        public FormCache(int cacheSeconds) : base(cacheSeconds)
        { }

        /// <summary>
        /// Initializes a new instance of the FormCache
        /// </summary>
        /// <param name="cacheSeconds">How many seconds until the cached data expires</param>
        /// <param name="expirationType">Type of cache expiration</param>
        public FormCache(int cacheSeconds, int expirationType) : base(cacheSeconds, expirationType)
        { }

        #endregion

        #region Properties

        /// <summary>
        /// Every key built in the private helpers below starts with this prefix.
        /// </summary>
        protected override string KeyPrefix
        {
            get { return "form:"; }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns a list of FormFields given a FormId
        /// </summary>
        /// <param name="formId">the Form Id to connect to</param>
        /// <returns>a list of FormFieldList</returns>
        public FormFieldList GetFormFieldList(long formId)
        {
            string cacheKey = GetFieldCacheKey(formId); ;

            // GetCachedFieldList casts directly, so a null entry reads as a miss.
            FormFieldList list = GetCachedFieldList(cacheKey);

            if (list == null)
            {
                list = this.Service.GetFormFieldList(formId);
                CacheFieldList(list, cacheKey);
            }

            return list;
        }

        /// <summary>
        /// Returns a list of submitted form data matching the criteria
        /// </summary>
        /// <param name="criteria">Criteria containing filtering and paging information</param>
        /// <returns>a list of FormSubmittedData</returns>
        public List<FormSubmittedData> GetSubmittedFormList(FormSubmittedCriteria criteria)
        {
            // The same "submitteddata" suffix goes to both key builders, so this list and its
            // paging total stay paired and apart from GetList's keys.
            string cacheKey = GetCacheKey(criteria, "submitteddata");

            List<FormSubmittedData> list = GetCachedList<FormSubmittedData>(cacheKey);

            string pagingInfocacheKey = this.GetPagingInfoTotalRecordsCacheKey(criteria, "submitteddata");

            if (list == null)
            {
                list = this.Service.GetSubmittedFormList(criteria);
                CacheList(list, cacheKey, this.KeyPrefix, null);

                // A zero total is not stored. A later hit then keeps whatever total the caller
                // passed.
                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingInfocacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // On a hit, the larger of the caller's total and the stored total is kept in the
                // criteria.
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(pagingInfocacheKey);

                if (cachedPagingInfo != null && (cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// Both ids are in the key, so each language version of a form is cached separately.
        /// </summary>
        public FormData GetItem(long formId, long langId)
        {
            string cacheKey = GetFormCacheKey(formId, langId);

            FormData data = this[cacheKey] as FormData;

            if (data == null)
            {
                data = this.Service.GetItem(formId, langId);
                CacheItem(cacheKey, data);
            }

            return data;
        }

        /// <summary>
        /// Returns a list of forms matching the criteria.
        /// </summary>
        /// <param name="criteria">Criteria</param>
        /// <returns>
        ///     List of forms.
        /// </returns>
        public List<FormData> GetList(FormCriteria criteria)
        {
            string cacheKey = GetCacheKey(criteria);

            List<FormData> list = GetCachedList<FormData>(cacheKey);

            string pagingInfocacheKey = this.GetPagingInfoTotalRecordsCacheKey(criteria);

            if (list == null)
            {
                list = this.Service.GetList(criteria);
                // List entries here are registered under "FormList:", not under KeyPrefix as
                // GetSubmittedFormList does.
                CacheList(list, cacheKey, "FormList:", null);


                if (criteria.PagingInfo.TotalRecords > 0)
                {
                    CacheItem(pagingInfocacheKey, criteria.PagingInfo);
                }
            }
            else
            {
                // On a hit, the caller's total is raised to the stored one, never lowered.
                PagingInfo cachedPagingInfo = this.GetCachedPagingInfo(pagingInfocacheKey);

                if (cachedPagingInfo != null && (cachedPagingInfo.TotalRecords > criteria.PagingInfo.TotalRecords))
                {
                    criteria.PagingInfo.TotalRecords = cachedPagingInfo.TotalRecords;
                }
            }

            return list;
        }

        /// <summary>
        /// The ref is not reassigned; only criteria.PagingInfo may change.
        /// </summary>
        List<FormData> IFormManager.GetListRef(ref FormCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        ///     Return Form HTML content with jScript
        /// </summary>
        /// <param name="FormID">FormId</param>
        /// <param name="LangId">LanguageId</param>        
        /// <returns>Html Content (form Html + javascript)</returns>
        public string GetFormHtmlWithValidation(long FormID, int LangId, string clientId, string uniqueId)
        {
            // FormID 12, LangId 1033, clientId "c" and uniqueId "u" give
            // "FormID:12LangID:1033ClientID:cUniqueID:u". This key has no KeyPrefix.
            string cacheKey = "FormID:" + FormID.ToString() + "LangID:" + LangId.ToString() + "ClientID:" + clientId + "UniqueID:" + uniqueId;

            string html = this.CacheManager.Get(cacheKey) as string;

            // Null and empty HTML both count as a miss, so an empty result is fetched again on
            // every call.
            if (string.IsNullOrEmpty(html))
            {
                html = this.Service.GetFormHtmlWithValidation(FormID, LangId, clientId, uniqueId);
                CacheItem(cacheKey, html);
            }

            return html;
        }

        /// <summary>
        ///     For Submitted Form Data Reports
        /// </summary>
        /// <param name="FormID">FormId</param>
        /// <returns>Submitted Data Report</returns>
        public System.Collections.ArrayList GetFormDataHistogramById(long FormID)
        {
            // Report data bypasses the cache, so each call reaches the service.
            return this.Service.GetFormDataHistogramById(FormID);
        }

        /// <summary>
        ///     For Submitted Form Data Reports
        /// </summary>
        /// <param name="FormID">FormId</param>
        /// <returns>Form Field Questions</returns>
        public System.Collections.Hashtable GetFormFieldQuestionsById(long FormID)
        {
            return this.Service.GetFormFieldQuestionsById(FormID);
        }

        /// <summary>
        /// Add form to database and return updated FormData
        /// </summary>
        /// <param name="formData">FormData</param>
        /// <returns>Updated FormData</returns>
        public FormData Add(FormData formData)
        {
            // Add, Update, Delete and SubmitFormData pass straight to the service; no cache entry
            // is touched here.
            return this.Service.Add(formData);
        }

        /// <summary>
        /// Update Form information in database
        /// and returns the result
        /// </summary>
        /// <param name="formData">FormData</param>
        /// <returns>Updated Form Data</returns>
        public FormData Update(FormData formData)
        {
            return this.Service.Update(formData);
        }

        /// <summary>
        /// Delete the requested form in database
        /// </summary>
        /// <param name="formId">ID of the form to be deleted</param>
        /// <param name="langId">language of the form to be deleted</param>
        public void Delete(long formId, int langId)
        {
            this.Service.Delete(formId, langId);
        }

        /// <summary>
        /// Submit the form data.
        /// </summary>
        /// <param name="Formid">form id</param>
        /// <param name="submitData">submitted form data.</param>
        /// <remarks>This is the completion of form
        /// and returns the submitted string.
        /// </remarks>
        public string SubmitFormData(long Formid, FormSubmittedData submitData)
        {
            return this.Service.SubmitFormData(Formid, submitData);
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// formId 12 gives "form:fieldlist:12".
        /// </summary>
        private string GetFieldCacheKey(long formId)
        {
            return this.KeyPrefix + "fieldlist:" + formId;
        }

        private string GetFormCacheKey(long formId, long langId)
        {
            // formId 12 and langId 1033 give "form:form:12lang:1033". The prefix and the "form:"
            // segment both appear.
            return this.KeyPrefix + "form:" + formId + "lang:" + langId;
        }


        private void CacheFieldList(FormFieldList list, string listKey)
        {
            this.CacheItem(listKey, list);
        }

        /// <summary>
        /// This uses a direct cast, so an entry of another type under the key throws instead of
        /// reading as a miss.
        /// </summary>
        protected FormFieldList GetCachedFieldList(string listKey)
        {
            return (FormFieldList)this.CacheManager.Get(listKey);
        }
        #endregion
    }
}
