using System;
using System.Collections.Generic;

using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    /// <summary>
    /// Summary description for UrlAliasRegExBI
    /// </summary>
    public class UrlAliasRegExBI
    {
        private UrlAliasRegExBL _UrlAliasRegExBL;
        private EkRequestInformation _RequestInfo;

        public UrlAliasRegExBI()
        {
            // Without explicit request information the current request's information is taken from
            // the factory's provider.
            _RequestInfo = Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
        }

        public UrlAliasRegExBI(EkRequestInformation requestInformation)
        {
            _RequestInfo = requestInformation;
        }

        private UrlAliasRegExBL GetInstance
        {
            get
            {
                // The business layer object is created on first use and reused for every later
                // call on this instance.
                if (_UrlAliasRegExBL == null)
                {
                    _UrlAliasRegExBL = new UrlAliasRegExBL(_RequestInfo);
                }

                return _UrlAliasRegExBL;
            }
        }

        /// <summary>
        /// Determines if the provided uri has a corresponding target. 
        /// NOTE:URL Alias Reg Ex must be enabled.
        /// </summary>
        /// <param name="urlAlias"></param>
        /// <returns></returns>
        /// <param name="host"></param>
        public string GetTarget(string urlAlias, string host)
        {
            // Every aliasing operation first checks that aliasing is enabled; when it is off,
            // lookups return empty values instead of failing.
            if (Utilities.isAliasingEnabled() == false)
            {
                return string.Empty;
            }

            return GetInstance.GetTarget(urlAlias, host);
        }

        /// <summary>
        /// Retrieves a list of regular expressions from the custom url aliasing
        /// </summary>
        /// <param name="paging">paging information</param>
        /// <param name="SiteId">Use this to filter results by site id. Use 0 to ignore SiteId.</param>
        /// <param name="onlyEnabled">Determines if query is filtered by enabled regular expressions.</param>
        /// <param name="field">The field to search for.</param>
        /// <param name="value">The value of teh criteria.</param>
        /// <param name="orderBy">Enumeration for ordering results.</param>
        /// <returns></returns>
        public List<UrlAliasRegExData> GetList(PagingInfo paging, Int64 SiteId, bool onlyEnabled, EkEnumeration.RegExAliasSearchField field, string value, EkEnumeration.RegExOrderBy orderBy)
        {
            if (Utilities.isAliasingEnabled() == false)
            {
                return new List<UrlAliasRegExData>();
            }

            return GetInstance.GetList(paging, SiteId, onlyEnabled, field, value, orderBy);
        }

        /// <summary>
        /// Retrieves a regular expression item based on it's primary id.
        /// </summary>
        /// <param name="regExId"></param>
        /// <returns></returns>
        public UrlAliasRegExData GetItem(Int64 regExId)
        {
            if (Utilities.isAliasingEnabled() == false)
            {
                // Disabled aliasing returns the shared placeholder object, not null, so callers
                // can tell "off" apart from "not found" only by comparing with it.
                return Utilities.NullUrlAliasRegExData;
            }

            return GetInstance.GetItem(regExId);
        }

        /// <summary>
        /// Adds URL aliasing data. Throws an exception on failure.
        /// </summary>
        /// <param name="data"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public UrlAliasRegExData Add(UrlAliasRegExData data, Int64 userId)
        {
            if (Utilities.isAliasingEnabled() == false)
            {
                // Enabled is checked before permissions, so with aliasing off even a user without
                // admin rights gets the placeholder instead of an exception.
                return Utilities.NullUrlAliasRegExData;
            }

            // Only administrators may change rules; the userId argument plays no part in this
            // check.
            if (Utilities.HasAdminPermissions() == false)
            {
                throw new Exception("User does not have sufficient permissions to add URL data.");
            }

            // userId is not passed on to the business layer.
            return GetInstance.Add(data);
        }

        /// <summary>
        /// Modifies existing URL aliasing data.
        /// </summary>
        /// <param name="data">URL aliasing data.</param>
        /// <param name="userId">Value for the user performing update operation.</param>
        /// <returns>Updated regular expression data.</returns>
        public UrlAliasRegExData Update(UrlAliasRegExData data, Int64 userId)
        {
            if (Utilities.isAliasingEnabled() == false)
            {
                return Utilities.NullUrlAliasRegExData;
            }

            if (Utilities.HasAdminPermissions() == false)
            {
                throw new Exception("User does not have sufficient permissions to modify URL aliasing data.");
            }

            // Returns the object from the business layer, which may differ from the data passed
            // in.
            return GetInstance.Update(data);
        }

        /// <summary>
        /// Sets enabled state for regular expression alias to true.
        /// </summary>
        /// <param name="regExId"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public UrlAliasRegExData Enable(Int64 regExId, Int64 userId)
        {
            if (Utilities.isAliasingEnabled() == false)
            {
                return Utilities.NullUrlAliasRegExData;
            }

            if (Utilities.HasAdminPermissions() == false)
            {
                throw new Exception("User does not have sufficient permissions to modify URL aliasing data.");
            }

            return GetInstance.Enable(regExId);
        }

        /// <summary>
        /// Sets enabled state for regular expression alias to false.
        /// </summary>
        /// <param name="regExId"></param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public UrlAliasRegExData Disable(Int64 regExId, Int64 userId)
        {
            if (Utilities.isAliasingEnabled() == false)
            {
                return Utilities.NullUrlAliasRegExData;
            }

            if (Utilities.HasAdminPermissions() == false)
            {
                throw new Exception("User does not have sufficient permissions to modify URL aliasing data.");
            }

            return GetInstance.Disable(regExId);
        }

        /// <summary>
        /// Deletes URL aliasing data.
        /// </summary>
        /// <param name="regExId"></param>
        /// <param name="userId"></param>
        public void Delete(Int64 regExId, Int64 userId)
        {
            if (Utilities.isAliasingEnabled() == false)
            {
                // Returns silently with aliasing off, so the caller cannot tell the row was left
                // in place.
                return;
            }

            if (Utilities.HasAdminPermissions() == false)
            {
                throw new Exception("User does not have sufficient permissions to delete URL data.");
            }

            GetInstance.Delete(regExId);
        }

        /// <summary>
        /// Retrieve a uri based on an expression and an expression map.
        /// </summary>
        /// <param name="url">The original uri.</param>
        /// <param name="expression">A regular expression used to validate the supplied url.</param>
        /// <param name="expressionMap">A regular expression used to transform a matching url.</param>
        /// <returns></returns>
        public string EvaluateExpression(Uri url, string expression, string expressionMap)
        {
            if (Utilities.isAliasingEnabled() == false)
            {
                return string.Empty;
            }

            // expression decides whether url matches; expressionMap shapes the result for a match.
            return GetInstance.EvaluateExpression(url, expression, expressionMap);
        }

        /// <summary>
        /// Clear the Url Aliasing Cache
        /// </summary>
        [Obsolete("Caching configured in unity.config")]
        public void ClearCache()
        {
        }

        /// <summary>
        /// Gets Regular Expression Priority drop down options
        /// </summary>
        /// <returns></returns>
        public List<EkEnumeration.RegExPriority> GetPriorityList()
        {
            // Lists every value of the priority enumeration in declared order, for a drop-down.
            return Utilities.EnumToList<EkEnumeration.RegExPriority>();
        }

        /// <summary>
        /// Retrieves all regular expression samples.
        /// </summary>
        /// <returns></returns>
        public List<RegExSampleData> GetRegExSampleList()
        {
            // The sample methods below skip both the enabled check and the permission check and go
            // straight to the business layer.
            return GetInstance.GetRegExSampleList();
        }

        /// <summary>
        /// Retrieves the specified regular expression sample
        /// </summary>
        /// <param name="expressionId"></param>
        /// <returns></returns>
        public RegExSampleData GetRegExSampleItem(long expressionId)
        {
            return GetInstance.GetRegExSampleItem(expressionId);
        }

        ///<summary>
        /// Adds a regular expression sample.
        /// </summary>
        /// <param name="data"> Object to pass data to </param>
        public RegExSampleData AddRegExSample(RegExSampleData data)
        {
            return GetInstance.AddRegExSample(data);
        }

        ///<summary>
        /// Updates a regular expression sample.  Returns the updated object.
        /// <param name="newExpression"> The new expression value </param>
        /// <param name="expressionId"> The expression id </param>
        /// </summary>
        public RegExSampleData UpdateSampleExpression(string newExpression, long expressionId)
        {
            // Each update method changes a single field of the sample named by expressionId and
            // returns the updated sample.
            return GetInstance.UpdateSampleExpression(newExpression, expressionId);
        }

        ///<summary>
        /// Updates a regular expression sample.  Returns the updated object.
        /// <param name="newExpressionMap"> The new expression map value </param>
        /// <param name="expressionId"> The expression id </param>
        /// </summary>
        public RegExSampleData UpdateSampleExpressionMap(string newExpressionMap, long expressionId)
        {
            return GetInstance.UpdateSampleExpressionMap(newExpressionMap, expressionId);
        }

        ///<summary>
        /// Updates a regular expression sample.  Returns the updated object.
        /// <param name="newTransformedUrl"> The new transformed url value </param>
        /// <param name="expressionId"> The expression id </param>
        /// </summary>
        public RegExSampleData UpdateSampleTransformedUrl(string newTransformedUrl, long expressionId)
        {
            return GetInstance.UpdateSampleTransformedUrl(newTransformedUrl, expressionId);
        }

        ///<summary>
        /// Updates a regular expression sample.  Returns the updated object.
        /// <param name="newDescription"> The new description value </param>
        /// <param name="expressionId"> The expression id </param>
        /// </summary>
        public RegExSampleData UpdateSampleDescription(string newDescription, long expressionId)
        {
            return GetInstance.UpdateSampleDescription(newDescription, expressionId);
        }

        /// <summary>
        /// Deletes the specified regular expression sample.
        /// </summary>
        /// <param name="expressionId"></param>
        public void DeleteRegExSample(long expressionId)
        {
            GetInstance.DeleteRegExSample(expressionId);
        }
    }
}
