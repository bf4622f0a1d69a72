/*
 * Manages regular-expression URL aliases and a separate set of stored regex samples, and resolves
 * incoming URLs against the enabled expressions. Each instance builds its data access object and
 * reads the alias settings once, at construction. Alias reads, writes and lookups are then gated
 * by the RegEx aliasing flag. Add, update and delete validate the row, run the shared static
 * strategy hooks around the data access call, and re-read the stored row where a result is
 * returned. URL resolution tries the site's enabled expressions in display order. MatchExpression
 * anchors each pattern to the whole alias and rewrites it into the target on the first match.
 */
#region using
using System;
using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Settings.UrlAliasing.Dal;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Instrumentation;
#endregion
namespace Jallavik.Cms.Settings.UrlAliasing
{
    public class UrlAliasRegExBL
    {
        #region Declarations

        /// <summary>
        /// Passed by reference to ValidateRI in both constructors, so the value used afterwards is
        /// whatever ValidateRI leaves there.
        /// </summary>
        private EkRequestInformation _RequestInfo;
        private UrlAliasRegExDal _UrlAliasRegExDal;
        /// <summary>
        /// Snapshot taken in CreateRWinstance. Changes to the settings after construction are not
        /// seen by this instance.
        /// </summary>
        private AliasSettings _UrlAliasSettings;
        /// <summary>
        /// Static and shared by every instance, filled lazily from ObjectFactory on first use.
        /// </summary>
        private static List<UrlAliasingStrategy> _strategies;
        private static readonly object padlock = new object();
        
        #endregion

        #region ctor

        public UrlAliasRegExBL()
        {
            // The field is still null here, so ValidateRI alone decides the request information
            // this instance uses.
            EkRequestInformation.ValidateRI(ref _RequestInfo);
            CreateRWinstance();
        }

        public UrlAliasRegExBL(EkRequestInformation requestInformation)
        {
            this._RequestInfo = requestInformation;
            EkRequestInformation.ValidateRI(ref _RequestInfo);
            CreateRWinstance();
        }
        #endregion

        #region Configuration
        private static List<UrlAliasingStrategy> Strategies
        {
            get
            {
                if (_strategies == null)
                {
                    _strategies = ObjectFactory.GetStrategyList<UrlAliasingStrategy>("UrlAliasing");
                }

                return _strategies;
            }
        }
#endregion
        #region Create RW instance
        
        /// <summary>
        /// The data access object uses this instance's request information. The alias settings,
        /// however, are read with request information from the global request info provider, not
        /// with _RequestInfo.
        /// </summary>
        private void CreateRWinstance()
        {
            _UrlAliasRegExDal = new UrlAliasRegExDal(_RequestInfo);
            IAliasSettingsManager mgr = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            _UrlAliasSettings = mgr.Get();
        }

        #endregion

        #region CRUD

        /// <summary>
        /// The filter is built in three steps: the site id, an optional enabled-only clause, then
        /// the search clause from BuildWhere. ReadData returns an empty list when RegEx aliasing is
        /// off.
        /// </summary>
        public List<UrlAliasRegExData> GetList(PagingInfo paging,
            long SiteId,
            bool onlyEnabled,
            EkEnumeration.RegExAliasSearchField field,
            string value,
            EkEnumeration.RegExOrderBy orderBy)
        {
            string where = string.Empty;
            string contentLang = Utilities.GetContentLanguage(_RequestInfo).ToString();

            where = "SiteId = " + SiteId;
           
            if (onlyEnabled == true)
            {
                where += "and IsEnabled = 1";
            }

            where += BuildWhere(field, value);

            return ReadData(paging, where, orderBy);

        }
        /// <summary>
        /// A row that is not found yields a new placeholder object with empty strings, not null.
        /// ValidateRow detects a missing row through its RegExId being 0.
        /// </summary>
        public UrlAliasRegExData GetItem(long regExId)
        {
            string where = string.Empty;
            string contentLang = Utilities.GetContentLanguage(_RequestInfo).ToString();
            List<UrlAliasRegExData> dataList;
            PagingInfo paging = new PagingInfo();

            where = " RegExId = " + regExId;

            dataList = ReadData(paging, where, EkEnumeration.RegExOrderBy.Ordinal);
            if (dataList.Count > 0)
            {
                return dataList[0];
            }

            return new UrlAliasRegExData(string.Empty, 0, string.Empty, string.Empty);

        }


        /// <summary>
        /// The single gate for every alias read. When RegEx aliasing is disabled, the data access
        /// object is never called and an empty list is returned.
        /// </summary>
        private List<UrlAliasRegExData> ReadData(PagingInfo paging, string where, EkEnumeration.RegExOrderBy orderBy)
        {
            List<UrlAliasRegExData> retList = new List<UrlAliasRegExData>();
            if (_UrlAliasSettings.IsRegExAliasingEnabled == true)
            {
                retList = _UrlAliasRegExDal.Fetch(paging, where, orderBy);
            }
            return retList;
        }

        public List<EkEnumeration.RegExPriority> GetPriority()
        {
            return Utilities.EnumToList<EkEnumeration.RegExPriority>();
        }

        /// <summary>
        /// Order is fixed: enabled check, validation, before-hook, insert, after-hook. A throw at
        /// any step stops the steps after it. The result is a fresh read by data.RegExId, not the
        /// input object.
        /// </summary>
        public UrlAliasRegExData Add(UrlAliasRegExData data)
        {
            try
            {
                if (_UrlAliasSettings.IsRegExAliasingEnabled == false)
                {
                    throw (new System.Data.DataException("Regular Expression(RegEx) Aliasing is disabled"));
                }
                ValidateRow(EkEnumeration.EditMode.Add, data, null);
                OnBeforeAddAlias(data);
                _UrlAliasRegExDal.CreateRecord(data);
                OnAfterAddAlias(data);
                return GetItem(data.RegExId);
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                // SQL error 2627 is turned into a readable duplicate-expression message. Every
                // other SQL error is rethrown unchanged.
                if (ex.Number == 2627)
                {
                    throw (new System.Exception("There is already an alias with this expression."));
                }
                else
                {
                    throw;
                }
            }
        }

        public UrlAliasRegExData Update(UrlAliasRegExData data)
        {
            UrlAliasRegExData currentData = null;
            UrlAliasRegExData retData = null;
            try
            {
                if (_UrlAliasSettings.IsRegExAliasingEnabled == false)
                {
                    throw (new System.Data.DataException("Regular Expression(RegEx) Aliasing is disabled"));
                }
                // The stored row is read first so ValidateRow can reject an update to an id that
                // does not exist.
                currentData = this.GetItem(data.RegExId);
                ValidateRow(EkEnumeration.EditMode.Update, data, currentData);
                OnBeforeUpdateAlias(data);
                int cnt = _UrlAliasRegExDal.Update(data);
                retData = this.GetItem(data.RegExId);
                // The row is re-read whether or not anything changed. The after-hook fires only
                // when the data access object reports at least one affected row.
                if (cnt > 0)
                {
                    OnAfterUpdateAlias(data);
                }
                return retData;
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                if (ex.Number == 2627)
                {
                    throw (new System.Exception(Jallavik.Cms.BusinessObjects.Settings.RegExAliasing.ErrorMessages.DuplicateRegex));
                }
                else
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Goes through Update so validation and strategy hooks apply just as for a full edit.
        /// Disable below does the same with the flag cleared.
        /// </summary>
        public UrlAliasRegExData Enable(long regExId)
        {
            UrlAliasRegExData data = null;
            UrlAliasRegExData retData = null;
            data = GetItem(regExId);
            data.IsEnabled = true;
            retData = this.Update(data);
            return retData;
        }

        public UrlAliasRegExData Disable(long regExId)
        {
            UrlAliasRegExData data = null;
            UrlAliasRegExData retData = null;
            data = GetItem(regExId);
            data.IsEnabled = false;
            retData = this.Update(data);
            return retData;
        }

        public void Delete(long regExId)
        {
            UrlAliasRegExData currentData = null;
            if (_UrlAliasSettings.IsRegExAliasingEnabled == false)
            {
                throw (new System.Data.DataException(Jallavik.Cms.BusinessObjects.Settings.RegExAliasing.ErrorMessages.DisableRegEx));
            }
            currentData = this.GetItem(regExId);
            // Only the existing row is checked for Delete, so passing null as the new row is
            // expected here.
            ValidateRow(EkEnumeration.EditMode.Delete, null, currentData);
            OnBeforeDeleteAlias(regExId);
            // The after-hook fires only when the data access object reports rows removed. The
            // before-hook has already run regardless.
            if ((_UrlAliasRegExDal.Delete(currentData) > 0))
            {
                OnAfterDeleteAlias(regExId);
            }
        }
        /// <summary>
        /// Removes by site id through the data access object. It does no row validation and runs no
        /// strategy hooks.
        /// </summary>
        public void DeleteSite(long SiteId)
        {
            if (_UrlAliasSettings.IsRegExAliasingEnabled == false)
            {
                throw (new System.Data.DataException(Jallavik.Cms.BusinessObjects.Settings.RegExAliasing.ErrorMessages.DisableRegEx));
            }
            _UrlAliasRegExDal.Delete(SiteId);
        }

          #endregion

        #region Routines

        public string GetTarget(Uri url)
        {
            string retUrl = string.Empty;
            // The alias is prepared relative to the site path before the host is used to pick the
            // site.
            var urlAlias = Utilities.PrepareUrl(url, _RequestInfo.SitePath);


            return GetTarget(urlAlias, url.Host);
        }

        
        public string GetTarget(string urlAlias, string host)
        {
            string retUrl = string.Empty;
            List<UrlAliasRegExData> dataList = new List<UrlAliasRegExData>();
            PagingInfo paging = new PagingInfo();
            string criteria;

            // Only the site's enabled expressions are read, in DisplayOrder, so an earlier
            // expression takes precedence when several could match.
            var siteId = Utilities.GetSiteId(host);
            criteria = " SiteId = " + siteId + " and IsEnabled = 1";
            if (dataList.Count == 0)
            {
                paging.RecordsPerPage = 0;
                dataList = this.ReadData(paging, criteria, EkEnumeration.RegExOrderBy.DisplayOrder);

            }

            // Returns the first non-empty rewrite. The result is an empty string when nothing
            // matches or when RegEx aliasing is off.
            foreach (UrlAliasRegExData dataItem in dataList)
            {
                //iterate over the data list and stop once we find a match
                retUrl = MatchExpression (urlAlias, dataItem.Expression, dataItem.ExpressionMap);
                if (!string.IsNullOrEmpty(retUrl))
                {
                    break;
                }
            }

            

            return retUrl;
        }


        /// <summary>
        /// Tests one expression and target against a URL without touching stored aliases. Any
        /// exception, such as an invalid pattern, comes back as text starting with "Error: "
        /// instead of being thrown.
        /// </summary>
        public string EvaluateExpression(Uri url, string expression, string target)
        {
            string sitePath = _RequestInfo.SitePath;
            string retUrl = string.Empty;
            string urlAlias = string.Empty;
            string fileName = string.Empty;

            try
            {
                urlAlias = MatchExpression(Utilities.GetAliasPart(url), expression, target);
            }
            catch (Exception ex)
            {
                urlAlias = "Error: " + ex.Message;
            }


            return urlAlias;

        }

        /// <summary>
        /// The sample methods each build their own RegExSamplesDal and are not gated by the RegEx
        /// aliasing flag.
        /// </summary>
        public List<RegExSampleData> GetRegExSampleList()
        {
            Jallavik.Cms.Settings.UrlAliasing.Dal.RegExSamplesDal regExSampleDal = new RegExSamplesDal(_RequestInfo);
            return regExSampleDal.Fetch(string.Empty);
        }

        public RegExSampleData GetRegExSampleItem(long expressionId)
        {
            Jallavik.Cms.Settings.UrlAliasing.Dal.RegExSamplesDal regExSampleDal = new RegExSamplesDal(_RequestInfo);

            List<RegExSampleData> dataList;
            string where = string.Empty;

            where = " ExpressionId = " + expressionId;

            dataList = regExSampleDal.Fetch(where);
            if (dataList.Count > 0)
            {
                return dataList[0];
            }

            // A missing sample yields a new placeholder object rather than null.
            return new RegExSampleData(string.Empty, string.Empty);

        }

        public RegExSampleData AddRegExSample(RegExSampleData data)
        {
            Jallavik.Cms.Settings.UrlAliasing.Dal.RegExSamplesDal regExSampleDal = new RegExSamplesDal(_RequestInfo);

            regExSampleDal.CreateRecord(data);

            return GetRegExSampleItem(data.ExpressionId);
        }

        /// <summary>
        /// Each UpdateSample method reads the sample, changes one field, writes the whole record,
        /// and returns a fresh read.
        /// </summary>
        public RegExSampleData UpdateSampleExpression(string newExpression, long expressionId)
        {
            Jallavik.Cms.Settings.UrlAliasing.Dal.RegExSamplesDal regExSampleDal = new RegExSamplesDal(_RequestInfo);
            RegExSampleData data = GetRegExSampleItem(expressionId);
            data.Expression = newExpression;
            regExSampleDal.Update(data);
            return GetRegExSampleItem(data.ExpressionId);
        }
        public RegExSampleData UpdateSampleExpressionMap(string newExpressionMap, long expressionId)
        {
            Jallavik.Cms.Settings.UrlAliasing.Dal.RegExSamplesDal regExSampleDal = new RegExSamplesDal(_RequestInfo);
            RegExSampleData data = GetRegExSampleItem(expressionId);
            data.ExpressionMap = newExpressionMap;
            regExSampleDal.Update(data);
            return GetRegExSampleItem(data.ExpressionId);
        }
        public RegExSampleData UpdateSampleTransformedUrl(string newTransformedUrl, long expressionId)
        {
            Jallavik.Cms.Settings.UrlAliasing.Dal.RegExSamplesDal regExSampleDal = new RegExSamplesDal(_RequestInfo);
            RegExSampleData data = GetRegExSampleItem(expressionId);
            data.TransformedUrl = newTransformedUrl;
            regExSampleDal.Update(data);
            return GetRegExSampleItem(data.ExpressionId);
        }
        public RegExSampleData UpdateSampleDescription(string newDescription, long expressionId)
        {
            Jallavik.Cms.Settings.UrlAliasing.Dal.RegExSamplesDal regExSampleDal = new RegExSamplesDal(_RequestInfo);
            RegExSampleData data = GetRegExSampleItem(expressionId);
            data.Description = newDescription;
            regExSampleDal.Update(data);
            return GetRegExSampleItem(data.ExpressionId);
        }

        public void DeleteRegExSample(long expressionId)
        {
            Jallavik.Cms.Settings.UrlAliasing.Dal.RegExSamplesDal regExSampleDal = new RegExSamplesDal(_RequestInfo);

            regExSampleDal.Delete(expressionId);
        }

        #endregion

        #region Privates

        /// <summary>
        /// A null value becomes empty and single quotes are doubled, so "o'k" becomes o''k inside
        /// the LIKE pattern. For field TransformedUrl the result is "  and TransformedUrl Like
        /// '%o''k%'".
        /// </summary>
        private string BuildWhere(EkEnumeration.RegExAliasSearchField field, string value)
        {
            string where = string.Empty;
            value = (value ?? string.Empty).Replace("'", "''");

            if (field == EkEnumeration.RegExAliasSearchField.Expression)
            {
                where = "  and ExpressionName Like '%" + value + "%'";
            }
            if (field == EkEnumeration.RegExAliasSearchField.TransformedUrl)
            {
                where = "  and TransformedUrl Like '%" + value + "%'";
            }
            // where is still empty here, so All yields " and ( ExpressionName Like '%v%' or
            // TransformedUrl Like '%v%')". Any field value other than the three tested returns an
            // empty string, which adds no filter.
            if (field == EkEnumeration.RegExAliasSearchField.All)
            {
                where = " and (" + where + " ExpressionName Like '%" + value + "%' or " +
                    " TransformedUrl Like '%" + value + "%')";
            }

            return where;
        }


        /// <summary>
        /// Reads expressions through the static GetListData for the URL host's site and does not
        /// consult _UrlAliasSettings. The first match wins, as in GetTarget.
        /// </summary>
        public string GetTargetUrl(Uri url)
        {
            long siteID = Utilities.GetSiteId(Utilities.GetHost(url));
            string urlAlias = Utilities.GetAliasPart(url);
            string retUrl = string.Empty;
            List<UrlAliasRegExData> dataList = new List<UrlAliasRegExData>();

            if (dataList.Count == 0)
            {
                dataList = Dal.UrlAliasRegExDal.GetListData(siteID);
            }

            foreach (UrlAliasRegExData dataItem in dataList)
            {
                //iterate over the data list and stop once we find a match
                retUrl = MatchExpression(urlAlias, dataItem.Expression, dataItem.ExpressionMap);
                if (!string.IsNullOrEmpty(retUrl))
                {
                    // Ensures the result is root-relative. For example, "item.aspx?id=42" becomes
                    // "/item.aspx?id=42", while "/item.aspx" is kept as is.
                    if (retUrl.StartsWith("/", StringComparison.InvariantCultureIgnoreCase))
                    {
                        //keep retUrl intact it already starts with "/"
                    }
                    else
                    {
                        retUrl = "/" + retUrl;
                    }
                    break;
                }

            }

            return retUrl;
        }

        /// <summary>
        /// The pattern is wrapped in ^ and $ so it must match the whole alias, ignoring case.
        /// Example: expression "products/(\d+)", target "item.aspx?id=$1" and alias "Products/42"
        /// give "item.aspx?id=42". No match returns an empty string. An invalid pattern throws from
        /// the Regex constructor.
        /// </summary>
        private static string MatchExpression(string aliasUrl, string expression, string target)
        {

            string urlAlias = string.Empty;

             var regExp = new System.Text.RegularExpressions.Regex("^" + expression + "$", System.Text.RegularExpressions.RegexOptions.IgnoreCase); 

            if (regExp.IsMatch(aliasUrl))
            {
                urlAlias = regExp.Replace(aliasUrl, target);
            }

            return urlAlias;
        }

        /// <summary>
        /// Compiling the pattern is the whole check. An invalid expression throws
        /// ArgumentException, and the built Regex is not kept.
        /// </summary>
        private void ValidateExpression(string expression)
        {
            System.Text.RegularExpressions.Regex regExp; 

            regExp = new System.Text.RegularExpressions.Regex( expression, System.Text.RegularExpressions.RegexOptions.IgnoreCase); 
        }

        /// <summary>
        /// Update and Delete require an existing row with a non-zero RegExId. Add and Update
        /// require a non-empty expression, map and name, then a compilable pattern, checked in that
        /// order.
        /// </summary>
        private void ValidateRow(EkEnumeration.EditMode editMode, UrlAliasRegExData newRow, UrlAliasRegExData oldRow)
        {
            if (editMode == EkEnumeration.EditMode.Update || editMode == EkEnumeration.EditMode.Delete)
            {
                if (oldRow.RegExId == 0)
                {
                    throw (new System.Data.DataException("Cannot have a null value for Id"));
                }
            }
            if (editMode == EkEnumeration.EditMode.Add || editMode == EkEnumeration.EditMode.Update)
            {

                if (string.IsNullOrEmpty(newRow.Expression))
                {

                    throw (new System.Data.DataException(Jallavik.Cms.BusinessObjects.Settings.RegExAliasing.ErrorMessages.EmptyExpression));
                }
                if (string.IsNullOrEmpty(newRow.ExpressionMap))
                {
                    throw (new System.Data.DataException(Jallavik.Cms.BusinessObjects.Settings.RegExAliasing.ErrorMessages.EmptyExpressionMap));
                }
                if (string.IsNullOrEmpty(newRow.ExpressionName))
                {
                    throw (new System.Data.DataException(Jallavik.Cms.BusinessObjects.Settings.RegExAliasing.ErrorMessages.EmptyExpressionName));
                }
                this.ValidateExpression(newRow.Expression);

            }
        }
        #endregion

        #region Event Handlers

        /// <summary>
        /// Each hook calls its matching strategy method on every strategy in list order, with a
        /// fresh CmsEventArgs for each call. An exception stops the remaining strategies, and in a
        /// before-hook it also prevents the data change.
        /// </summary>
        private void OnBeforeAddAlias(UrlAliasRegExData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnBeforeAddRegExAlias(data, new CmsEventArgs());
            }
        }

        private void OnAfterAddAlias(UrlAliasRegExData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnAfterAddRegExAlias(data, new CmsEventArgs());
            }
        }

        private void OnBeforeUpdateAlias(UrlAliasRegExData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnBeforeUpdateRegExAlias(data, new CmsEventArgs());
            }
        }

        private void OnAfterUpdateAlias(UrlAliasRegExData data)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnAfterUpdateRegExAlias(data, new CmsEventArgs());
            }
        }

        /// <summary>
        /// The delete hooks pass only the id, not the row that was loaded for validation.
        /// </summary>
        private void OnBeforeDeleteAlias(long id)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnBeforeDeleteRegExAlias(id, new CmsEventArgs());
            }
        }

        private void OnAfterDeleteAlias(long id)
        {
            foreach (var strategy in Strategies)
            {
                strategy.OnAfterDeleteRegExAlias(id, new CmsEventArgs());
            }
        }

        #endregion
    }
}
