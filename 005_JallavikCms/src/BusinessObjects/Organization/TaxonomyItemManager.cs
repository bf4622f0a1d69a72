using System;
using System.Linq;
using Jallavik.Cms.Common;
using System.Collections.Generic;
using Jallavik.Cms.Organization;
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.User;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.BusinessObjects.Organization.DataIO;

namespace Jallavik.Cms.BusinessObjects.Organization
{
    /// <summary>
    /// TaxonomyItemManager class
    /// Used to Build/Update/Delete Taxonomy
    /// </summary>
    public class TaxonomyItemManager : CmsBusinessObject, ITaxonomyItemManager
    {
        #region variables
        /// <summary>
        /// Tax only
        /// </summary>
        protected Int32 taxonomyLanguage = -1;
        /// <summary>
        /// Tax only
        /// </summary>
        protected string strTaxonomyIds = string.Empty;
        protected Int32 totalItems;
        protected Int32 currentPosition;
        protected string[] result;
            #endregion

        #region Private fields

        EkContent _ekContent;
        EkUser _ekUser;

        DirectoryUserData[] dirUserData;
        DirectoryUserRequest uReq;
        DirectoryAdvancedUserData uDirectory;
        TaxonomyData taxData;
        ContentData cntData;
        TaxonomyRequest taxReq;
        #endregion

        #region Constructors

        private TaxonomyItemManager()
            : base()
        { }
        /// <summary>
        /// Constructor include RequestInformation to allow acces to 
        /// Cookies, Refferer, UserAgent and the ContentLanguage for display
        /// </summary>
        /// <param name="requestInformation"></param>
        public TaxonomyItemManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion
        
        #region Properties

        private TaxonomyItemManagerDal _taxonomyItemManagerDal;
        private TaxonomyItemManagerDal TaxonomyItemManagerDal
        {
            get
            {
                if (_taxonomyItemManagerDal == null)
                {
                    if (RequestInformation == null)
                        throw (new InvalidObjectException("RequestInformation property must be set before using class."));

                    _taxonomyItemManagerDal = new TaxonomyItemManagerDal(RequestInformation);
                }
                return _taxonomyItemManagerDal;
            }
        }
        
        private EkContent Ekcontent
        {
            get
            {
                if (_ekContent == null)
                    _ekContent = new Jallavik.Cms.Content.EkContent(base.RequestInformation);

                return _ekContent;
            }
        }
        
        private EkUser Ekuser
        {
            get
            {
                if (_ekUser == null)
                    _ekUser = new EkUser(base.RequestInformation);

                return _ekUser;
            }
        }
        
        #endregion

        #region ITaxonomyItemManager Members

        /// <summary>
        /// Assigns an item (content or user) to a particular category (Taxonomy)
        /// <remarks>The parameter "TaxonomyId" is expected to be just a single Id</remarks>
        /// </summary>
        public TaxonomyItemData Add(TaxonomyItemData taxonomyItemData)
        {
            Log.WriteStartMethod();
            try
            {
                CheckLogin();
                ValidateDataObject(taxonomyItemData);

                EkContent m_refContent = new EkContent(this.RequestInformation);
                // if not set, get it from request information
                if (taxonomyItemData.TaxonomyLanguageId <= 0)
                    taxonomyItemData.TaxonomyLanguageId = RequestInformation.ContentLanguage;

                TaxonomyRequest tRequest = new TaxonomyRequest
                    {
                        TaxonomyId = taxonomyItemData.TaxonomyId, TaxonomyIdList = taxonomyItemData.ItemId.ToString(),
                        TaxonomyItemType = taxonomyItemData.ItemType, TaxonomyLanguage = taxonomyItemData.TaxonomyLanguageId
                    };
                m_refContent.AddTaxonomyItem(tRequest);
                return taxonomyItemData;
            }
            finally
            {
                Log.WriteEndMethod();
            }     
        }

        /// <summary>
        /// Updates a taxonomy item by removing it and assigning it again
        /// </summary>
        public TaxonomyItemData Update(TaxonomyItemData taxonomyItemData)
        {
            Log.WriteStartMethod();
            try
            {
                CheckLogin();
                ValidateDataObject(taxonomyItemData);

                // delete the existing taxononomy data.
                RemoveItem(taxonomyItemData.TaxonomyId, taxonomyItemData.ItemId, taxonomyItemData.ItemType,
                    taxonomyItemData.TaxonomyLanguageId > 0 ? taxonomyItemData.TaxonomyLanguageId : RequestInformation.ContentLanguage);
                // create new items and assign it to the taxonomy.
                Add(taxonomyItemData);
                
                OnAfterUpdateTaxonomyItem(taxonomyItemData);
                return taxonomyItemData;
            }
            finally
            {
                Log.WriteEndMethod();
            }      
        }

        /// <summary>
        /// Delete an Taxononomy Item based on the taxonomy and user ids
        /// Used to Delete Users or ContentItems from a Taxonomy
        /// </summary>
        /// <param name="taxonomyId">Taxonomy Id</param>
        /// <param name="taxonomyItemId">ContentId or UserId</param>
        /// <param name="type">Taxonomy Item Type (User or Content)</param>
        public void Delete(long taxonomyId, long taxonomyItemId, EkEnumeration.TaxonomyItemType type)
        {
            Log.WriteStartMethod();
            try
            {
                CheckLogin();
                RemoveItem(taxonomyId, taxonomyItemId, type, RequestInformation.ContentLanguage);
            }
            finally
            {
                Log.WriteEndMethod();
            }     
        }

        /// <summary>
        /// Removes the item from the taxonomy in the language given, then runs the after-delete
        /// strategies.
        /// </summary>
        private void RemoveItem(long taxonomyId, long taxonomyItemId, EkEnumeration.TaxonomyItemType type, int language)
        {
            EkContent m_refContent = new EkContent(this.RequestInformation);
            TaxonomyRequest m_refRequest = new TaxonomyRequest();

            m_refRequest.TaxonomyId = taxonomyId;
            m_refRequest.TaxonomyIdList = taxonomyItemId.ToString();
            m_refRequest.TaxonomyItemType = type;
            m_refRequest.TaxonomyLanguage = language;
            m_refContent.RemoveTaxonomyItem(m_refRequest);

            OnAfterDeleteTaxonomyItem(taxonomyItemId);
        }

        /// <summary>
        /// Reorders the existing taxononomy based on the given position
        /// Used to reorder users or visible content in an existing taxonomy
        /// </summary>
        /// <param name="taxonomyId">The root taxonomy id</param>
        /// <param name="itemId">The id of the user or content that is to be reorder in the specified taxononomy</param>
        /// <param name="position">Position where the item is to be placed</param>
        /// <param name="itemType">Type of the item to be reordered: ItemTypeUser (User) or ItemTypeTaxonomy (Content)</param>
        /// <param name="forAllLanguages">If true, user items are reordered for all languages. Otherwise, reordering applies only to the current language.</param>
        public void Reorder(long taxonomyId, long itemId, int position, EkEnumeration.TaxonomyReorderItemType itemType, bool forAllLanguages = false)
        {
            try
            {
                if (itemType.ToString() == EkEnumeration.TaxonomyReorderItemType.ItemTypeUser.ToString()) // User only
                {
                    ReorderUser(taxonomyId, itemId, position, forAllLanguages);
                }
                else if (itemType.ToString() == EkEnumeration.TaxonomyReorderItemType.ItemTypeTaxonomy.ToString()) // Content only
                {
                    ReorderContent(taxonomyId, itemId, position);
                }
            }
            catch (Exception ex)
            {
                EkException.ThrowException(ex);
            }
        }
        public void ReorderUser(long taxonomyId, long userId, int position, bool forAllLanguages)
        {
            taxReq = new TaxonomyRequest();
            taxonomyLanguage = Ekcontent.RequestInformation.ContentLanguage;
            taxReq.PageSize = 99999999;
            taxReq.TaxonomyId = taxonomyId;
            taxReq.TaxonomyLanguage = taxonomyLanguage;
            taxReq.IncludeItems = true;
            //Check if the user exists
            if (Ekuser.GetUserByID(userId, false, false) == null)
            {
                throw new CmsException(GetMessage("There is no user for the given Id"));
            }
            uReq = new DirectoryUserRequest();
            uDirectory = new DirectoryAdvancedUserData();
            uReq.GetItems = true;
            uReq.DirectoryId = taxonomyId;
            uReq.DirectoryLanguage = taxonomyLanguage;
            uReq.PageSize = 99999;
            uReq.CurrentPage = 1;
            uDirectory = _ekContent.LoadDirectory(ref uReq);
            totalItems = uDirectory.DirectoryItems.Count();
            taxReq.TaxonomyItemType = Common.EkEnumeration.TaxonomyItemType.User;
            dirUserData = uDirectory.DirectoryItems;
            if ((dirUserData != null))
            {
                if ((dirUserData.Length != 0))
                {
                    totalItems = dirUserData.Length;
                }
                else
                {
                    totalItems = 0;
                }
                result = new string[totalItems];
                if (totalItems <= 1)
                {
                    throw new CmsException(GetMessage("Taxonomy does not have more than one items to reorder"));
                }
                if ((position - 1) >= totalItems)
                {
                    throw new CmsException(GetMessage("Item position index is out of bound"));
                }
                else
                {
                    //getting the taxonomy id's as string
                    for (int i = 0; i < dirUserData.Length; i++)
                    {
                        result[i] = dirUserData[i].Id.ToString();
                        if (dirUserData[i].Id == userId)
                        {
                            currentPosition = i;
                        }
                    }
                    result[currentPosition] = dirUserData[position - 1].Id.ToString();
                    result[position - 1] = userId.ToString();
                    //string array to string conversion for TaxonmyId's
                    strTaxonomyIds = string.Join(",", result);
                    taxReq = new TaxonomyRequest();
                    taxReq.TaxonomyIdList = strTaxonomyIds;
                    taxReq.TaxonomyId = taxonomyId;
                    taxReq.TaxonomyLanguage =taxonomyLanguage;
                    taxReq.TaxonomyItemType = Common.EkEnumeration.TaxonomyItemType.User;
                    if (forAllLanguages)
                    {
                        _ekContent.ReOrderAllLanguageTaxonomyItems(taxReq);
                    }
                    else
                    {
                        _ekContent.ReOrderTaxonomyItems(taxReq);
                    }
                }
            }
        }
        public void ReorderContent(long taxonomyId, long contentId, int position)
        {
            taxReq = new TaxonomyRequest();
            taxonomyLanguage = Ekcontent.RequestInformation.ContentLanguage;
            taxReq.PageSize = 99999999;
            taxReq.TaxonomyId = taxonomyId;
            taxReq.TaxonomyLanguage = taxonomyLanguage;
            taxReq.IncludeItems = true;
            cntData = new ContentData();
            //Check if the content exists
            cntData = _ekContent.GetContentById(contentId);
            if (cntData == null)
            {
                throw new CmsException("There are currently no Content with the supplied ID");
            }
            taxReq.TaxonomyItemType = Common.EkEnumeration.TaxonomyItemType.Content;
            taxData = _ekContent.ReadTaxonomy(ref taxReq);
            if ((taxData.TaxonomyItems != null))
            {
                if ((taxData.TaxonomyItems.Length != 0))
                {
                    totalItems = taxData.TaxonomyItems.Length;
                }
                else
                {
                    totalItems = 0;
                }
                result = new string[totalItems];
                if (totalItems <= 1)
                {
                    throw new CmsException(GetMessage("Taxonomy does not have more than one items to reorder"));
                }
                if ((position - 1) >= totalItems)
                {
                    throw new CmsException(GetMessage("Item position index is out of bound"));
                }
                else
                {
                    //getting the taxonomy id's as string
                    for (int i = 0; i < taxData.TaxonomyItems.Length; i++)
                    {
                        result[i] = taxData.TaxonomyItems[i].ItemId.ToString();
                        if (taxData.TaxonomyItems[i].Id == contentId)
                        {
                            currentPosition = i;
                        }
                    }
                    result[currentPosition] = taxData.TaxonomyItems[position - 1].Id.ToString();
                    result[position - 1] = contentId.ToString();
                    //string array to string conversion for TaxonmyId's
                    strTaxonomyIds = string.Join(",", result);
                    taxReq = new TaxonomyRequest();
                    taxReq.TaxonomyIdList = strTaxonomyIds;
                    taxReq.TaxonomyId = taxonomyId;
                    taxReq.TaxonomyLanguage = taxonomyLanguage;                       
                    _ekContent.ReOrderTaxonomyItems(taxReq);
                }
            }
            else
            {
                throw new CmsException(GetMessage("No items assigned in the taxonomy"));
            }
        }

        /// <summary>
        /// get a list of taxonomy items (content or user)
        /// </summary>
        /// <param name="criteria">The user's pagination/sorting info. Get these from user. Returns the actual number.
        ///     Required taxonomyID, optional languageID, recursive</param>
        /// <returns>taxonomy item list</returns>
        public List<TaxonomyItemData> GetList(TaxonomyItemCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return TaxonomyItemManagerDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        List<TaxonomyItemData> ITaxonomyItemManager.GetListRef(ref TaxonomyItemCriteria criteria)
        {
            return GetList(criteria);
        }

        #endregion

        #region "Event handling"
        List<Extensibility.TaxonomyItemStrategy> _taxonomyItemStrategyList = null;
        protected List<Extensibility.TaxonomyItemStrategy> TaxonomyItemStrategyList
        {
            get
            {
                if (_taxonomyItemStrategyList == null)
                {
                    _taxonomyItemStrategyList = ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.TaxonomyItemStrategy>("TaxonomyItem");
                }
                return _taxonomyItemStrategyList;
            }
        }

        protected void OnAfterDeleteTaxonomyItem(long id)
        {
            foreach (Extensibility.TaxonomyItemStrategy strategy in TaxonomyItemStrategyList)
            {
                Extensibility.CmsEventArgs eventArgs = new Extensibility.CmsEventArgs(id, RequestInformation);
                strategy.OnAfterDeleteTaxonomyItem(id, eventArgs);
            }
        }

        protected void OnAfterUpdateTaxonomyItem(TaxonomyItemData TaxonomyItem)
        {
            foreach (Extensibility.TaxonomyItemStrategy strategy in TaxonomyItemStrategyList)
            {
                Extensibility.CmsEventArgs eventArgs = new Extensibility.CmsEventArgs(TaxonomyItem.Id, RequestInformation);
                strategy.OnAfterUpdateTaxonomyItem(TaxonomyItem, eventArgs);
            }
        }
        #endregion
        private void CheckLogin()
        {
            // If basic authenticated or root user and real user, dont error.
            if (RequestInformation.UserId != EkConstants.InternalAdmin)
            {
                if ((0 >= RequestInformation.UserId) || (0 != RequestInformation.IsMembershipUser))
                {
                    throw new CmsException(GetMessage("com: user does not have permission"));
                }
            }
        }
    }
}
