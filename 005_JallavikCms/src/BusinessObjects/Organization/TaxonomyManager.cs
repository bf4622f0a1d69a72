/*
 * Manages taxonomy categories for the current request. It checks permissions and type rules, runs
 * registered TaxonomyStrategy hooks around add, update and delete, and passes the storage work to
 * a lazily created TaxonomyManagerDal or an EkContent instance. Add and Update share one pipeline:
 * ValidateUser, ValidateTaxonomyTypes, ValidateConfigurations, before-hooks, the DAL write, the
 * configuration write, then after-hooks. Reads go through GetTree, which builds a TaxonomyRequest
 * from the request's content language and paging data. Some validation paths set
 * RequestInformation.ContentLanguage to 0 on the shared request object, so later reads in the same
 * call chain use that language.
 */
namespace Jallavik.Cms.BusinessObjects.Organization
{
#region using

using System;
using System.Collections.Generic;
using System.Security.Principal;
using System.Reflection;
using System.Data.SqlTypes;
using System.Text;
using System.Linq;
using Jallavik.Cms.BusinessObjects.Organization.DataIO;
using Jallavik.Cms.Common;
using static Jallavik.Cms.Common.EkEnumeration;
using Jallavik.Cms.Content;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Organization;
using Jallavik.Cms.User;
using Newtonsoft.Json;
using System.ServiceModel;

#endregion

    /// <summary>
    /// Manage the taxonomy items
    /// </summary>
    public class TaxonomyManager : Jallavik.Cms.CmsBusinessObject, ITaxonomyManager
    {
        #region Declarations and Constructors

        /// <summary>
        /// Filled on first use by the TaxonomyManagerDal property, which checks RequestInformation
        /// before building it.
        /// </summary>
        TaxonomyManagerDal _taxonomyManagerDal;
        /// <summary>
        /// Cached EkContent filled by the EkContent property. Reorder reads this field directly
        /// rather than through the property. The field is set by then because a non-null GetItem
        /// result has already gone through GetTaxonomyConfigurationList, which uses the property.
        /// </summary>
        Jallavik.Cms.Content.EkContent _ekContent = null;
        /// <summary>
        /// Strategies registered under the "Taxonomy" key. TaxonomyStrategyList loads them once and
        /// reuses them for every hook call on this instance.
        /// </summary>
        List<TaxonomyStrategy> _TaxonomyStrategyList;

        /// <summary>
        /// Default Constructor
        /// </summary>
        private TaxonomyManager() { }

        /// <summary>
        /// Manages taxonomy items.
        /// </summary>
        /// <param name="requestInformation">Object containing request information.</param>
        public TaxonomyManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Builds the data-access object from RequestInformation on first access and caches it for
        /// later calls. It throws InvalidObjectException if RequestInformation is null at that
        /// first access.
        /// </summary>
        private Organization.DataIO.TaxonomyManagerDal TaxonomyManagerDal
        {
            get
            {
                if (_taxonomyManagerDal == null)
                {
                    if (this.RequestInformation == null)
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");

                    _taxonomyManagerDal = new Organization.DataIO.TaxonomyManagerDal(this.RequestInformation);
                }
                return _taxonomyManagerDal;
            }
        }

        /// <summary>
        /// Creates the shared EkContent on first use. Unlike TaxonomyManagerDal, it does not check
        /// RequestInformation first.
        /// </summary>
        Jallavik.Cms.Content.EkContent EkContent
        {
            get
            {
                if (this._ekContent == null)
                {
                    this._ekContent = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
                }
                return this._ekContent;
            }

        }

        #endregion Declarations and Constructors

        #region Manager-specific
        #region Public Methods (CRUD)

        /// <summary>
        /// Adds a taxonomy to the data store.
        /// </summary>
        /// <param name="taxonomyData"></param>
        /// <exception cref="CmsException" />
        /// <returns>The taxonomy added or null</returns>
        public TaxonomyData Add(TaxonomyData taxonomyData)
        {
            // Order matters here. Permission and type checks run before any strategy sees the
            // data, and the before-hooks, each followed by CheckCancelAction, run before the DAL
            // write. As side effects, ValidateUser may copy the parent's FolderId onto
            // taxonomyData and may set the request's ContentLanguage to 0.
            Log.WriteStartMethod();
            try
            {
                this.ValidateUser(taxonomyData);
                this.ValidateTaxonomyTypes(taxonomyData);
                this.ValidateConfigurations(taxonomyData);
                OnBeforeAddTaxonomy(taxonomyData);
                TaxonomyManagerDal.Add(taxonomyData);
                // Configurations are written only when the list is non-empty, so an empty list
                // leaves any stored configuration untouched. The Id is read after the DAL call, so
                // it is whatever Id taxonomyData holds at that point.
                if (taxonomyData.TaxonomyConfigurations.Count > 0)
                {
                    // Each enum value becomes its integer value in a comma list. For example,
                    // configurations with values 1 and 3 give "1,3".
                    string cfgList = string.Join(",", taxonomyData.TaxonomyConfigurations.ConvertAll<int>(c => (int)c));
                    this.EkContent.UpdateTaxonomyConfig(taxonomyData.Id, cfgList);
                }
                OnAfterAddTaxonomy(taxonomyData);
                // Returns the same object that was passed in, including any changes made by
                // validation, hooks or the DAL.
                return taxonomyData;
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Updates a taxonomy in the data store.
        /// </summary>
        /// <param name="taxonomyData"></param>
        /// <exception cref="CmsException" />
        /// <returns>The taxonomy updated or null</returns>
        public TaxonomyData Update(TaxonomyData taxonomyData)
        {
            // Follows the same sequence as Add, using the update hooks and the DAL Update call.
            // The validation side effects on FolderId and ContentLanguage apply here too.
            Log.WriteStartMethod();
            try
            {
                this.ValidateUser(taxonomyData);
                this.ValidateTaxonomyTypes(taxonomyData);
                this.ValidateConfigurations(taxonomyData);
                OnBeforeUpdateTaxonomy(taxonomyData);
                TaxonomyManagerDal.Update(taxonomyData);
                // As in Add, an empty configuration list skips the configuration write rather than
                // clearing stored values.
                if (taxonomyData.TaxonomyConfigurations.Count > 0)
                {
                    string cfgList = string.Join(",", taxonomyData.TaxonomyConfigurations.ConvertAll<int>(c => (int)c));
                    this.EkContent.UpdateTaxonomyConfig(taxonomyData.Id, cfgList);
                }                OnAfterUpdateTaxonomy(taxonomyData);
                return taxonomyData;
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Deletes a taxonomy from the data store.
        /// </summary>
        /// <param name="id"></param>
        /// <exception cref="CmsException" />
        /// <returns>void</returns>        
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                // This overload loads the taxonomy and runs ValidateUser on it, so owner, friend
                // or group rules apply to user and group categories. Other types, or an id that
                // loads nothing, need admin or taxonomy administrator.
                IsAdminOrTaxonomyAdmin(id);
                // This overload passes language 0 to both hooks and sends no language to the DAL.
                OnBeforeDeleteTaxonomy(id, 0);
                TaxonomyManagerDal.Delete(id);
                OnAfterDeleteTaxonomy(id, 0);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Deletes a taxonomy on the basis of language from the data store.
        /// </summary>
        /// <param name="id"></param>
        /// <param name="LanguageId"></param>
        /// <exception cref="CmsException" />
        /// <returns>void</returns>        
        public void Delete(long id, int LanguageId)
        {
            Log.WriteStartMethod();
            try
            {
                // This overload uses only the role check, so owners of user or group categories
                // are not admitted through it.
                IsAdminOrTaxonomyAdmin();
                OnBeforeDeleteTaxonomy(id, LanguageId);
                TaxonomyManagerDal.Delete(id, LanguageId);
                OnAfterDeleteTaxonomy(id, LanguageId);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Deletes multiple taxonomies on the basis of Ids from the data store.
        /// </summary>
        /// <param name="ids"></param>
        /// <param name="LanguageId"></param>
        /// <exception cref="CmsException" />
        /// <returns>void</returns>        
        public void Delete(string[] ids, int LanguageId)
        {
            Log.WriteStartMethod();
            try
            {
                IsAdminOrTaxonomyAdmin();
                // Each entry is parsed on its own, and hooks and the DAL delete run once per
                // accepted id. Entries that fail to parse, or that are zero or negative, are
                // skipped without error. For example, {"12","x","-4","15"} deletes 12 and 15 only.
                foreach (string item in ids)
                {
                    long temp = 0;
                    // TryParse leaves temp at 0 on failure, and the check below treats 0 as a
                    // skip.
                    long.TryParse(item, out temp);
                    if (temp > 0)
                    {
                        OnBeforeDeleteTaxonomy(temp, LanguageId);
                        TaxonomyManagerDal.Delete(temp, LanguageId);
                        OnAfterDeleteTaxonomy(temp, LanguageId);
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Gets the selected taxonomy item
        /// </summary>
        /// <param name="id">taxonomy item id</param>
        /// <returns>Taxonomy item for the specified id</returns>
        public TaxonomyData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                // Type None turns off the type filter in GetTree, so a taxonomy of any type is
                // returned. The call asks for depth 1, no items and default paging.
                TaxonomyData taxData = GetTree(id, 1, false, null, TaxonomyType.None);
                if (taxData != null)
                {
                    // Configurations come from a separate EkContent call, made only when a
                    // taxonomy was found.
                    taxData.TaxonomyConfigurations = this.GetTaxonomyConfigurationList(taxData.Id);
                }
                return taxData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Get only first level taxonomy item
        /// </summary>
        /// <param name="path">taxonomy path</param>
        /// <returns>Taxonomy item for the same path</returns>
        public TaxonomyData GetItem(string path)
        {
            Log.WriteStartMethod();
            try
            {
                // The path overload filters on Content, so a path that resolves to another type
                // yields null.
                TaxonomyData taxData = GetTree(path, 1, false, null, TaxonomyType.Content);
                if (taxData != null)
                {
                    taxData.TaxonomyConfigurations = this.GetTaxonomyConfigurationList(taxData.Id);
                }
                return taxData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the specified taxonomy items
        /// </summary>
        /// <param name="taxonomyId">The select taxonomy Id.</param>
        /// <param name="depth">Number of levels of taxonomies to include below the specified value.</param>
        /// <param name="includeItems">True to include all the items associated with the taxonomy item, otherwise false.</param>
        /// <param name="pagingInfo">Paging information used to determine the number of child taxonomy to return in results and which page of records to return.</param>
        /// <param name="type">Type of taxonomy to return.</param>
        /// <param name="sortOrder">Item or taxonomy sort order to use when returning associated data.</param>
        /// <returns>Taxonomy with the given id</returns>
        public TaxonomyData GetTree(long taxonomyId, int depth = 1, bool includeItems = false, PagingInfo pagingInfo = null, TaxonomyType type = TaxonomyType.None, TaxonomyItemsSortOrder sortOrder = TaxonomyItemsSortOrder.SortOrder)
        {
            // A fresh PagingInfo is made when none is given, and its TotalRecords is then lost.
            // Callers that want the count must pass their own PagingInfo.
            if (pagingInfo == null)
                pagingInfo = new PagingInfo();

            // Builds a new EkContent for each call instead of using the cached field or property.
            Jallavik.Cms.Content.EkContent _ekContent = new EkContent(this.RequestInformation);
            TaxonomyRequest taxonomyRequest = new TaxonomyRequest()
            {
                TaxonomyId = taxonomyId,
                TaxonomyLanguage = this.RequestInformation.ContentLanguage,
                CurrentPage = pagingInfo.CurrentPage,
                Depth = depth,
                IncludeItems = includeItems,
                PageSize = pagingInfo.RecordsPerPage,
                SortOrder = Enum.GetName(typeof(TaxonomyItemsSortOrder), sortOrder)
            };
            // The type goes on the request only when it is not None; None asks for any type.
            if ((type != TaxonomyType.None))
            {
                taxonomyRequest.TaxonomyType = type;
            }

            TaxonomyData data = _ekContent.LoadTaxonomy(ref taxonomyRequest);
            // Writes the record count from the load back into the caller's PagingInfo.
            pagingInfo.TotalRecords = taxonomyRequest.RecordsAffected;
            // With a type filter, the result is checked again after loading, and a taxonomy of
            // another type becomes null.
            if((data != null) && type != TaxonomyType.None && data.TaxonomyType != type)
            {
                data = null;
            }
            return data;
        }

        /// <summary>
        /// Gets the specified taxonomy items
        /// </summary>
        /// <param name="taxonomyPath">The select taxonomy Path.</param>
        /// <param name="depth">Number of levels of taxonomies to include below the specified value.</param>
        /// <param name="includeItems">True to include all the items associated with the taxonomy item, otherwise false.</param>
        /// <param name="pagingInfo">Paging information used to determine the number of child taxonomy to return in results and which page of records to return.</param>
        /// <param name="type">Type of taxonomy to return.</param>
        /// <param name="sortOrder">Item or taxonomy sort order to use when returning associated data.</param>
        /// <returns>Taxonomy on a given path</returns>
        public TaxonomyData GetTree(string taxonomyPath, int depth = 1, bool includeItems = false, PagingInfo pagingInfo = null, TaxonomyType type = TaxonomyType.Content, TaxonomyItemsSortOrder sortOrder = TaxonomyItemsSortOrder.SortOrder)
        {
            // As in the id overload, a missing PagingInfo is replaced by a local one whose count
            // the caller never sees.
            if (pagingInfo == null)
                pagingInfo = new PagingInfo();

            Jallavik.Cms.Content.EkContent _ekContent = new EkContent(this.RequestInformation);
            // Unlike the id overload, the type is always sent. The check below drops any result
            // whose type differs, including when type is None.
            TaxonomyRequest taxonomyRequest = new TaxonomyRequest()
            {
                TaxonomyPath = taxonomyPath,
                TaxonomyLanguage = this.RequestInformation.ContentLanguage,
                CurrentPage = pagingInfo.CurrentPage,
                Depth = depth,
                IncludeItems = includeItems,
                PageSize = pagingInfo.RecordsPerPage,
                SortOrder = Enum.GetName(typeof(TaxonomyItemsSortOrder), sortOrder),
                TaxonomyType = type
            };

            TaxonomyData data = _ekContent.LoadTaxonomy(ref taxonomyRequest);
            pagingInfo.TotalRecords = taxonomyRequest.RecordsAffected;
            // Any loaded taxonomy whose type differs from the requested one becomes null.
            if ((data != null) && data.TaxonomyType != type)
            {
                data = null;
            }
            return data;
        }

        /// <summary>
        /// Reorder the Taxonomies of the same parent
        /// </summary>
        /// <param name="taxonomyId">The select taxonomy Id.</param>
        /// <param name="position">Position of the taxonomy in the tree</param>
        /// <param name="forAllLanguages">Should we apply the changes for all laguages - optional - default is false</param>
        public void Reorder(long taxonomyId, int position, bool forAllLanguages = false)
        {
            // Swaps the taxonomy with the sibling at a 1-based position among its parent's
            // children, then sends the new id order to EkContent. Any exception goes to
            // EkException.ThrowException. If GetItem finds nothing, nothing else happens.
            TaxonomyRequest _TaxonomyRequestData = null;
            TaxonomyData _CurrTaxonomyData = null;
            TaxonomyBaseData[] _neighborsTaxonomyData = null;
            int _CurrLocation = -1;
            int totalItems = 0;
            int currTaxonomyPosition = 0;
            string[] taxIds = null;
            string taxIdList = string.Empty;

            try
            {
                _CurrTaxonomyData = new TaxonomyData();
                // GetItem's result replaces the new object straight away, and a null result skips
                // all the work below.
                _CurrTaxonomyData = this.GetItem(taxonomyId);

                if (_CurrTaxonomyData != null)
                {
                    _TaxonomyRequestData = new Jallavik.Cms.TaxonomyRequest();
                    // The current content language, held in _CurrLocation, is used both to read
                    // the siblings and to save the new order.
                    _CurrLocation = _ekContent.RequestInformation.ContentLanguage;
                    //Get all the parent's children
                    _TaxonomyRequestData.PageSize = 99999999;
                    _TaxonomyRequestData.TaxonomyId = _CurrTaxonomyData.ParentId;
                    _TaxonomyRequestData.TaxonomyLanguage = _CurrLocation;
                    _neighborsTaxonomyData = (TaxonomyBaseData[])_ekContent.ReadAllSubCategories(_TaxonomyRequestData);

                    // Set the count
                    if (_neighborsTaxonomyData != null)
                    {
                        totalItems = _neighborsTaxonomyData.Length;
                    }
                    else
                    {
                        totalItems = 0;
                    }

                    //Builds the taxonomy ids using the comma delimited format
                    taxIds = new string[totalItems];
                    // At least two siblings are needed; one or none throws.
                    if (totalItems <= 1)
                    {
                        throw new CmsException(GetMessage("Taxonomy does not have more than one category to reorder"));
                    }

                    // position is 1-based. With 3 siblings, position 4 throws here while positions
                    // 1 to 3 pass.
                    if (position - 1 >= totalItems)
                    {
                        throw new CmsException(GetMessage("Taxonomy position index is out of bound"));
                    }

                    // Copies the sibling ids in their current order and notes the index of the
                    // taxonomy being moved. If that taxonomy is not among them, the index stays 0.
                    for (int _Index = 0; _Index < _neighborsTaxonomyData.Length; _Index++)
                    {
                        taxIds[_Index] = _neighborsTaxonomyData[_Index].Id.ToString();
                        if (_neighborsTaxonomyData[_Index].Id == taxonomyId)
                        {
                            currTaxonomyPosition = _Index;
                        }
                    }

                    // Swaps two slots rather than shifting the rest. With siblings 10, 20, 30,
                    // taxonomyId 30 and position 1, index 2 is set to 10 and index 0 to 30, giving
                    // "30,20,10".
                    taxIds[currTaxonomyPosition] = _neighborsTaxonomyData[position - 1].Id.ToString();
                    taxIds[position - 1] = taxonomyId.ToString();

                    taxIdList = String.Join(",", taxIds);

                    //taxonomy request data
                    _TaxonomyRequestData = new Jallavik.Cms.TaxonomyRequest();
                    // The full comma list of sibling ids under the same parent, in the new order.
                    _TaxonomyRequestData.TaxonomyIdList = taxIdList;
                    _TaxonomyRequestData.TaxonomyId = _CurrTaxonomyData.ParentId;
                    _TaxonomyRequestData.TaxonomyLanguage = _CurrLocation;

                    // When forAllLanguages is true, the order is saved through the all-languages
                    // call; otherwise only the current language is reordered.
                    if (forAllLanguages)
                    {
                        _ekContent.ReOrderAllLanguageCategories(_TaxonomyRequestData);
                    }
                    else
                    {
                        _ekContent.ReOrderCategories(_TaxonomyRequestData);
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }
        #endregion Public Methods (CRUD)

        #region Public Methods (Read)

        /// <summary>
        /// Get a list of taxonomy items
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns>Taxonomy items within the specified criteria</returns>
        public List<TaxonomyData> GetList(TaxonomyCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                // Passes the criteria straight to the DAL; the paging and filter handling happen
                // there.
                return TaxonomyManagerDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Get a list of taxonomy items that have the specified custom property.
        /// </summary>
        /// <param name="criteria">taxnomy custom properity criteria</param>
        /// <returns>List criteria criteria using inclusive OR.</returns>
        public List<TaxonomyData> GetList(TaxonomyCustomPropertyCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return TaxonomyManagerDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Get a list of taxonomy items that have the specified custom property.
        /// </summary>
        /// <param name="criteria">taxnomy custom properity criteria</param>
        /// <returns>List criteria criteria using inclusive OR.</returns>
        List<TaxonomyData> ITaxonomyManager.GetListTaxCustRef(ref TaxonomyCustomPropertyCriteria criteria)
        {
            // The ref parameter is only read and passed on; this method never replaces the
            // criteria reference.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Get a list of all Taxonomy
        /// </summary>
        List<TaxonomyData> ITaxonomyManager.GetListRef(ref TaxonomyCriteria criteria)
        {
            // Same forwarding as the custom-property variant; the ref criteria reference is never
            // reassigned.
            return this.GetList(criteria);
        }
        /// <summary>
        /// Gets a list of all the Taxonomy configurations for the given taxonomy id
        /// </summary>
        /// <param name="taxonomyId"></param>
        /// <returns></returns>
        public List<TaxonomyConfiguration> GetTaxonomyConfigurationList(long taxonomyId)
        {
            Log.WriteStartMethod();
            try
            {
                // Each stored id is cast to the TaxonomyConfiguration enum, and a value with no
                // named member still casts.
                return this.EkContent.GetAllConfigIdListByTaxonomy(taxonomyId).ConvertAll<TaxonomyConfiguration>(i => (TaxonomyConfiguration)i);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates the Taxonomy Configuration for the given taxonomyId
        /// </summary>
        /// <param name="taxonomyId"></param>
        /// <param name="configurationList"></param>
        public void UpdateTaxonomyConfigurations(long taxonomyId, List<TaxonomyConfiguration> configurationList)
        {
            Log.WriteStartMethod();
            try
            {
                // Requires admin or taxonomy administrator; ownership of user or group categories
                // is not considered here.
                this.IsAdminOrTaxonomyAdmin();
                // Unlike Add and Update, which skip the write on an empty list, this method throws
                // on a null or empty list. It also makes no Level check of the kind
                // ValidateConfigurations makes.
                if (configurationList == null || configurationList.Count == 0)
                {
                    throw new CmsException(GetMessage("please select at least one configuration"));
                }

                var taxlist = new StringBuilder();

                configurationList.ForEach(tc =>
                {
                    // Each value is appended with a trailing comma.
                    taxlist.Append(string.Format("{0},", (int)tc));
                });

                // The last comma is trimmed before saving, so values 1 and 3 become "1,3".
                this.EkContent.UpdateTaxonomyConfig(taxonomyId, taxlist.ToString().TrimEnd(new char[] { ',' }));
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Used for saving Taxonomy Data xml into database
        /// </summary>
        /// <param name="taxonomyXml">Taxonomy Xml Data</param>
        /// <param name="title">Catalog Title</param>
        /// <returns>Taxonomy Id</returns>
        public long ImportTaxonomy(string taxonomyXml,string title)
        {
            Log.WriteStartMethod();
            try
            {
                // Only admins or taxonomy administrators may import.
                this.IsAdminOrTaxonomyAdmin();
                //If xml contains main collection class then call it accordingly
                if(taxonomyXml.IndexOf("<ArrayOfTaxonomyData ") != -1)
                {
                    return Content.ImportTaxonomyCollection(taxonomyXml, title);
                }
                else
                {
                    return Content.ImportTaxonomy(taxonomyXml, title);
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Used for move under the destination taxonomy
        /// </summary>
        /// <param name="sourceTaxonomyId">Source Taxonomy Id</param>
        /// <param name="destinationTaxonomyId">Dest. Taxonomy Id</param>
        public void MoveTaxonomy(long sourceTaxonomyId, long destinationTaxonomyId)
        {
            Log.WriteStartMethod();
            try
            {
                // Moving requires admin or taxonomy administrator; ownership is not considered.
                IsAdminOrTaxonomyAdmin();
                // Both ids must load through GetItem, which reads in the request's current content
                // language. If either one is missing, the method throws "Invalid Taxonomy Id".
                var srcTax = GetItem(sourceTaxonomyId);
                var destTax = GetItem(destinationTaxonomyId);
                if(srcTax == null || destTax == null)
                {
                    throw new CmsException(GetMessage("Invalid Taxonomy Id"));
                }
                Content.MoveTaxonomy(sourceTaxonomyId, destinationTaxonomyId, true);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #endregion Public Methods (Read)

        #endregion Manager-specific
 
        #region COMMON - used by all managers
        #region Extensions

        /// <summary>
        /// Loaded once from ObjectFactory under the "Taxonomy" key and cached in the field.
        /// </summary>
        protected List<TaxonomyStrategy> TaxonomyStrategyList
        {
        get
        {
            if (_TaxonomyStrategyList == null)
                _TaxonomyStrategyList = ObjectFactory.GetStrategyList<TaxonomyStrategy>("Taxonomy");

            return _TaxonomyStrategyList;
        }
        }

        /// <summary>
        /// Runs OnBeforeDelete on each strategy in list order, each with its own CmsEventArgs.
        /// CheckCancelAction is called right after each one, with this method's name obtained by
        /// reflection.
        /// </summary>
        protected void OnBeforeDeleteTaxonomy(long id, int languageId)
        {
            foreach (TaxonomyStrategy strategy in this.TaxonomyStrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(id, this.RequestInformation);
                strategy.OnBeforeDelete(id, languageId, e);
                strategy.CheckCancelAction(MethodBase.GetCurrentMethod().Name, e);
            }
        }

        /// <summary>
        /// After-hooks get fresh event args and are not followed by a CheckCancelAction call.
        /// </summary>
        protected void OnAfterDeleteTaxonomy(long id, int languageId)
        {
            foreach (TaxonomyStrategy strategy in this.TaxonomyStrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(id, this.RequestInformation);
                strategy.OnAfterDelete(id, languageId, e);
            }
        }

        /// <summary>
        /// Same pattern as the delete before-hook: each strategy gets new args keyed by
        /// taxonomy.Id, followed by CheckCancelAction.
        /// </summary>
        protected void OnBeforeUpdateTaxonomy(TaxonomyData taxonomy)
        {
            foreach (TaxonomyStrategy strategy in this.TaxonomyStrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(taxonomy.Id, this.RequestInformation);
                strategy.OnBeforeUpdate(taxonomy, e);
                strategy.CheckCancelAction(MethodBase.GetCurrentMethod().Name, e);
            }
        }

        /// <summary>
        /// After-update hooks run only once the DAL update and the configuration write have
        /// finished.
        /// </summary>
        protected void OnAfterUpdateTaxonomy(TaxonomyData taxonomy)
        {
            foreach (TaxonomyStrategy strategy in this.TaxonomyStrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(taxonomy.Id, this.RequestInformation);
                strategy.OnAfterUpdate(taxonomy, e);
            }
        }

        /// <summary>
        /// Before-add hooks run prior to the DAL call, so taxonomy.Id here is the value the caller
        /// supplied.
        /// </summary>
        protected void OnBeforeAddTaxonomy(TaxonomyData taxonomy)
        {
            foreach (TaxonomyStrategy strategy in this.TaxonomyStrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(taxonomy.Id, this.RequestInformation);
                strategy.OnBeforeAdd(taxonomy, e);
                strategy.CheckCancelAction(MethodBase.GetCurrentMethod().Name, e);
            }
        }

        /// <summary>
        /// Runs after the DAL add, so the event args carry the Id the object holds after the write.
        /// </summary>
        protected void OnAfterAddTaxonomy(TaxonomyData taxonomy)
        {
            foreach (TaxonomyStrategy strategy in this.TaxonomyStrategyList)
            {
                CmsEventArgs e = new CmsEventArgs(taxonomy.Id, this.RequestInformation);
                strategy.OnAfterAdd(taxonomy, e);
            }
        }


        /// <summary>
        /// Collects the ids of the taxonomies EkContent returns for the folder. A null or empty
        /// result gives an empty list, never null.
        /// </summary>
        private List<long> GetTaxonomyIdListForFolder(long folderId)
        {
            List<long> retval = new List<long>();

            TaxonomyBaseData[] lists = EkContent.GetAllFolderTaxonomy(folderId);
            if ((lists != null) && (lists.Length > 0))
            {
                foreach (TaxonomyBaseData item in lists)
                {
                    retval.Add(item.Id);
                }
            }

            return retval;
        }

        #endregion
        /// <summary>
        /// Checks if the loggedin user is an admin or taxonomy admin
        /// Throws and exception if the user is neither
        /// </summary>
        private void IsAdminOrTaxonomyAdmin()
        {
            // Reads UserId, whereas ValidateUser checks CallerId.
            var callerId = this.RequestInformation.UserId;
            // Passes when the user is an admin or a member of the TaxonomyAdministrator role, and
            // throws otherwise.
            if (!this.IsAdmin() && !this.EkContent.IsARoleMember((long)EkEnumeration.CmsRoleIds.TaxonomyAdministrator, callerId, false))
            {
                throw new CmsException(this.GetMessage("msg login taxonomy administrator"));
            }
        }

        /// <summary>
        /// Checks if the loggedin user is an admin or taxonomy admin or owner of taxonomy
        /// Throws and exception if the user is neither
        /// </summary>
        private void IsAdminOrTaxonomyAdmin(long id)
        {
            // The request sets only the id, so the load uses the request defaults for everything
            // else. The result, which may be null, goes to ValidateUser, and a null result falls
            // back to the admin check there.
            var taxonomyRequest = new TaxonomyRequest() { TaxonomyId = id };
            var taxonomyData = this.EkContent.LoadTaxonomy(ref taxonomyRequest);
            this.ValidateUser(taxonomyData);
        }

        private void ValidateConfigurations(TaxonomyData taxonomyData)
        {
            // Only taxonomies at Level 1 or below may carry configurations. For example, Level 2
            // with one configuration throws, while Level 2 with none passes.
            if (taxonomyData.Level > 1 && taxonomyData.TaxonomyConfigurations.Count > 0)
            {
                throw new CmsException(this.GetMessage("taxonomy validation configuration"));
            }
        }

        /// <summary>
        /// Validates the taxonomy data for the hidden taxonomies
        /// </summary>
        /// <param name="taxonomyData"></param>
        private void ValidateTaxonomyTypes(TaxonomyData taxonomyData)
        {
            // A type must be given; None is rejected before any other rule.
            if (taxonomyData.TaxonomyType == TaxonomyType.None)
            {
                throw new CmsException(this.GetMessage("taxonomy type required"));
            }
            // Hidden user and group categories need an existing parent of the same type.
            // ContentLanguage is first set to 0 on the shared request, so this parent lookup and
            // later reads use language 0.
            if (taxonomyData.TaxonomyType == TaxonomyType.GroupCategory || taxonomyData.TaxonomyType == TaxonomyType.UserCategory)
            {
                this.RequestInformation.ContentLanguage = 0;
                TaxonomyData parentTaxonomyData = this.GetItem(taxonomyData.ParentId);
                if (parentTaxonomyData == null || parentTaxonomyData.TaxonomyType != taxonomyData.TaxonomyType)
                {
                    throw new CmsException(this.GetMessage("can not add hidden taxonomy"));
                }
            }

            // Locale taxonomies may not carry a template id or an image. A parent, if one is
            // found, must also be Locale, and a parent id that loads nothing is accepted.
            if (taxonomyData.TaxonomyType == TaxonomyType.Locale)
            {
                if (taxonomyData.TemplateId > 0)
                {
                    throw new CmsException(this.GetMessage("Template ID not required"));
                }
                if (!string.IsNullOrEmpty(taxonomyData.Image))
                {
                    throw new CmsException(this.GetMessage("TaxonomyImage not required"));
                }
                if (taxonomyData.ParentId > 0)
                {
                    var parentTaxonomyData = this.GetItem(taxonomyData.ParentId);
                    if (parentTaxonomyData != null && parentTaxonomyData.TaxonomyType != taxonomyData.TaxonomyType)
                    {
                        throw new CmsException(this.GetMessage("non locale taxonomy"));
                    }
                }
            }
            else
            {
                // A non-locale taxonomy with a found Locale parent is rejected; a parent that
                // loads nothing passes here.
                if (taxonomyData.ParentId > 0)
                {
                    var parentTaxonomyData = this.GetItem(taxonomyData.ParentId);
                    if (parentTaxonomyData != null && parentTaxonomyData.TaxonomyType == TaxonomyType.Locale)
                    {
                        throw new CmsException(this.GetMessage("Non locale taxonomy should not be added under locale taxonomy"));
                    }
                }
            }
        }

        /// <summary>
        /// A null taxonomy, or a type other than user or group category, needs admin or taxonomy
        /// administrator. User and group categories are checked against their ancestor owner
        /// instead.
        /// </summary>
        private void ValidateUser(TaxonomyData taxonomyData)
        {
            if (taxonomyData != null)
            {
                if ((taxonomyData.TaxonomyType == TaxonomyType.UserCategory || taxonomyData.TaxonomyType == TaxonomyType.GroupCategory))
                {
                    // For user and group categories there are three outcomes. No ParentId throws.
                    // A parent that is missing, or not a user or group category, throws "Invalid
                    // ParentId". Otherwise the owner rules below apply.
                    if (taxonomyData.ParentId > 0)
                    {
                        // Setting language 0 on the shared request before the lookup also affects
                        // every later read made through this manager.
                        RequestInformation.ContentLanguage = 0;
                        TaxonomyData taxData = this.GetItem(taxonomyData.ParentId);

                        if (taxData != null)
                        {
                            if (taxData.TaxonomyType == TaxonomyType.UserCategory || taxData.TaxonomyType == TaxonomyType.GroupCategory)
                            {
                                // The child takes the parent's FolderId, overwriting any value it
                                // carried. ValidateTaxonomyTypes later checks that parent and
                                // child have the same type.
                                taxonomyData.FolderId = taxData.FolderId;
                                //Finds the taxonomies parent and verifies the user relationship
                                var ownerId = this.Content.GetTaxonomyRecursiveToParent(taxData.ParentId, taxData.LanguageId, (int)taxData.TaxonomyType)
                                    .Where(f => f.Level == 1).Select(f => Convert.ToInt64(f.Name)).FirstOrDefault();

                                // ownerId is the Name of the Level 1 entry in the ancestor chain,
                                // parsed as a long, or 0 when no Level 1 entry exists. For a group
                                // category, that id is mapped to a CMS group the caller must
                                // belong to, unless the caller is admin or taxonomy administrator.
                                if (taxData.TaxonomyType == TaxonomyType.GroupCategory)
                                {
                                    if (!this.User.IsAGroupMember(this.RequestInformation.CallerId, this.User.GetCmsGroupForCommunityGroup(ownerId)) && !this.IsAdmin() && !this.EkContent.IsARoleMember((long)EkEnumeration.CmsRoleIds.TaxonomyAdministrator, this.RequestInformation.CallerId, false))
                                    {
                                        throw new Jallavik.Cms.Common.CmsException("Loggedin user must be member of a given ParentId taxonomy group.");
                                    }
                                }
                                else
                                {
                                    // For a user category, the caller passes as the owner, as a
                                    // friend of the owner, as admin, or as taxonomy administrator.
                                    if (!(this.RequestInformation.CallerId == ownerId || this.Content.IsFriendForUser(ownerId, this.RequestInformation.CallerId) || this.IsAdmin() || this.EkContent.IsARoleMember((long)EkEnumeration.CmsRoleIds.TaxonomyAdministrator, this.RequestInformation.CallerId, false)))
                                    {
                                        throw new Jallavik.Cms.Common.CmsException("Loggedin user must be a admin or colleague or same user to the given ParentId taxonomy.");
                                    }
                                }
                            }
                            else
                            {
                                throw new Jallavik.Cms.Common.CmsException("Invalid ParentId");
                            }
                        }
                        else
                        {
                            throw new Jallavik.Cms.Common.CmsException("Invalid ParentId");
                        }
                    }
                    else
                    {
                        throw new Jallavik.Cms.Common.CmsException("Cannot add group or user taxonomy without ParentId.");
                    }
                }
                else if(!this.IsAdmin() && !this.EkContent.IsARoleMember((long)EkEnumeration.CmsRoleIds.TaxonomyAdministrator, this.RequestInformation.CallerId, false))
                {
                    // Taxonomy types other than user or group category need admin or taxonomy
                    // administrator.
                    throw new CmsException(this.GetMessage("msg login taxonomy administrator"));
                }
            }
            else if (!this.IsAdmin() && !this.EkContent.IsARoleMember((long)EkEnumeration.CmsRoleIds.TaxonomyAdministrator, this.RequestInformation.CallerId, false))
            {
                // A null taxonomy, such as an id that loaded nothing during delete, falls back to
                // the same role check.
                throw new CmsException(this.GetMessage("msg login taxonomy administrator"));
            }
        }
        #endregion COMMON - used by all managers
    }
}
