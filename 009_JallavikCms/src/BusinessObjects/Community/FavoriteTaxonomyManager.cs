/*
 * Manages a user's favorites folders, which are taxonomy nodes of the Favorites community type.
 * Add, Update and Delete go to a FavoriteTaxonomyDal created on first use, after CheckLogin has
 * refused anonymous or membership users. Reads build a DirectoryContentRequest, load the taxonomy
 * through EkContent, and copy it into a FavoriteTaxonomyData tree, optionally filling each
 * folder's items through a favorite manager obtained from ObjectFactory. GetUserTaxonomy reads
 * another user's folder only when CanViewUsersTaxonomy allows it. After an update or delete, each
 * strategy registered under "FavoriteTaxonomy" is notified.
 */
namespace Jallavik.Cms.BusinessObjects.Community
{
    using System.Collections.Generic;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Jallavik.Cms.Community.Data;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Provides business methods for managing favorite folders
    /// </summary>
    public class FavoriteTaxonomyManager : CmsBusinessObject, IFavoriteTaxonomyManager
    {
        /// <summary>
        /// Cached by FavoriteFolderDal and built from the request information present when it was
        /// first created.
        /// </summary>
        private FavoriteTaxonomyDal _favoriteFolderDal;
        /// <summary>
        /// Obtained from ObjectFactory on first use, not built from this object's
        /// RequestInformation.
        /// </summary>
        private IFavoriteManager _favManager;
        private List<FavoriteTaxonomyStrategy> _favoriteTaxonomyStrategyList = null;

        #region Constructors

        /// <summary>
        /// Creates an instacne of the object
        /// </summary>
        public FavoriteTaxonomyManager()
        {
        }

        /// <summary>
        /// Calles the constructor of the base class, passing the 
        /// Request Information object
        /// </summary>
        /// <param name="requestInformation">Request Information object</param>
        public FavoriteTaxonomyManager(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Throws InvalidObjectException if RequestInformation is null on first access; after that,
        /// the cached DAL is returned.
        /// </summary>
        private FavoriteTaxonomyDal FavoriteFolderDal
        {
            get
            {
                if (null == _favoriteFolderDal)
                {
                    if (null == this.RequestInformation)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _favoriteFolderDal = new FavoriteTaxonomyDal(RequestInformation);
                }

                return _favoriteFolderDal;
            }
        }

        private IFavoriteManager FavoriteManager
        {
            get
            {
                if (_favManager == null)
                {
                    _favManager = ObjectFactory.GetFavoriteManager();
                }
                return _favManager;
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Adds a new favorite folder.
        /// </summary>
        /// <param name="favoriteFolderData">favorite folder data.</param>
        /// <returns>A fullly populated FavoriteTaxonomyData object.</returns>
        public FavoriteTaxonomyData Add(FavoriteTaxonomyData favoriteFolderData)
        {
            Log.WriteStartMethod();
            try
            {
                CheckLogin();

                // A ParentId of 0 is rejected, so a folder can only be created beneath an existing
                // folder such as the user's root.
                if (favoriteFolderData.ParentId == 0)
                {
                    throw new CmsException("A valid ParentId is required.  This ID should be the root Favorites Taxonomy for the corresponding User. Use FavoriteTaxonomyManager.GetUserFolder to getthis value.");
                }

                // Returns the DAL's result rather than the object passed in; no strategies are
                // notified on add.
                return this.FavoriteFolderDal.Add(favoriteFolderData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Update a favorite folder.
        /// </summary>
        /// <param name="favoriteFolderData">favorite folder data.</param>
        /// <returns>A fullly populated FavoriteTaxonomyData object.</returns>
        public FavoriteTaxonomyData Update(FavoriteTaxonomyData favoriteFolderData)
        {
            Log.WriteStartMethod();
            try
            {
                CheckLogin();

                // The DAL's returned object replaces the argument, and that object is what
                // strategies receive and what the caller gets back.
                favoriteFolderData = this.FavoriteFolderDal.Update(favoriteFolderData);
                this.OnAfterUpdateFavoriteTaxonomy(favoriteFolderData);

                return favoriteFolderData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Delete favorite folder.
        /// </summary>
        /// <param name="id">Favorite folder id.</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                CheckLogin();

                // Strategies are notified only if the DAL delete returns without throwing.
                this.FavoriteFolderDal.Delete(id);
                this.OnAfterDeleteFavoriteTaxonomy(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a specific user's favorites item folder
        /// </summary>
        /// <param name="id">Favorite taxonomy id.</param>
        /// <returns>FavoritesFolderData object.</returns>
        public FavoriteTaxonomyData GetItem(long id)
        {
            // There is no CheckLogin here; the lookup is scoped to the current request user
            // through request.UserId.
            Log.WriteStartMethod();
            DirectoryContentRequest request = new DirectoryContentRequest();
            try
            {
                request.DirectoryId = id;
                request.BookMark = EkEnumeration.CommunityType.Favorites;
                request.UserId = RequestInformation.UserId;

                // Only the folder and its direct children are loaded, without favorite items,
                // using the first page of 50.
                request.GetItems = false;
                request.Depth = 1;
                request.CurrentPage = 1;
                request.PageSize = 50;
                // A language of 0 or less leaves the request's own DirectoryLanguage unchanged.
                if (RequestInformation.ContentLanguage > 0)
                {
                    request.DirectoryLanguage = RequestInformation.ContentLanguage;
                }

                return this.GetFavoriteFolderData(request);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a specific user's favorites item folder tree
        /// </summary>
        /// <param name="id">Favorite folder id.</param>
        /// <param name="depth">depth of sub folder to retrieve.</param>
        /// <param name="includeItems">if true then all favorite items are retreived.</param>
        /// <param name="pagingInfo">paging information </param>
        /// <returns>FavoritesFolderData object.</returns>
        public FavoriteTaxonomyData GetTree(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            Log.WriteStartMethod();
            DirectoryContentRequest request = new DirectoryContentRequest();
            try
            {
                request.DirectoryId = id;
                request.BookMark = EkEnumeration.CommunityType.Favorites;
                request.UserId = RequestInformation.UserId;

                // Depth, item loading and paging come from the caller. pagingInfo must not be
                // null, since its fields are read here.
                request.GetItems = includeItems;
                request.Depth = depth;
                request.CurrentPage = pagingInfo.CurrentPage;
                request.PageSize = pagingInfo.RecordsPerPage;
                if (RequestInformation.ContentLanguage > 0)
                {
                    request.DirectoryLanguage = RequestInformation.ContentLanguage;
                }

                FavoriteTaxonomyData data = this.GetFavoriteFolderData(request);
                pagingInfo.TotalRecords = request.TotalPages;
                return data;
            }

            finally
            {
                Log.WriteEndMethod();
            }
        }
        /// <summary>
        /// Gets a specific user's favorites user folder. 
        /// </summary>
        /// <param name="userId">user id of user whos folder is returned.</param>
        /// <returns>FavoritesFolderData object.</returns>
        public FavoriteTaxonomyData GetUserTaxonomy(long userId)
        {
            Log.WriteStartMethod();
            DirectoryContentRequest request = new DirectoryContentRequest();

            // A caller who may not view the target user's folder gets null rather than an
            // exception. CheckLogin still throws for anonymous or membership callers.
            CheckLogin();
            if (!CanViewUsersTaxonomy(userId)) { return null; }

            try
            {
                // Directory id 0 is sent with the target user's id instead of a folder id; Depth
                // and PageSize keep the request's defaults.
                request.DirectoryId = 0;
                request.BookMark = EkEnumeration.CommunityType.Favorites;
                request.UserId = userId;

                request.GetItems = true;
                request.CurrentPage = 1;
                if (RequestInformation.ContentLanguage > 0)
                {
                    request.DirectoryLanguage = RequestInformation.ContentLanguage;
                }

                return this.GetFavoriteFolderData(request);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #region Helpers
        /// <summary>
        /// Returns null when LoadTaxonomy returns null. Otherwise it copies Description, Id, Name
        /// and ParentId into a new FavoriteTaxonomyData and fills its subtree, loading items only
        /// when the request's GetItems flag is set.
        /// </summary>
        private FavoriteTaxonomyData GetFavoriteFolderData(DirectoryContentRequest req)
        {
            FavoriteTaxonomyData favTaxonomyData = null;
            TaxonomyData taxonomyItem = null;

            taxonomyItem = new EkContent(this.RequestInformation).LoadTaxonomy(ref req);
            if (taxonomyItem != null)
            {
                favTaxonomyData = new FavoriteTaxonomyData() { Description = taxonomyItem.Description, Id = taxonomyItem.Id, Name = taxonomyItem.Name, ParentId = taxonomyItem.ParentId };
                LoadFavoriteTaxonomy(favTaxonomyData, taxonomyItem, req.GetItems);
            }

            return favTaxonomyData;
        }

        /// <summary>
        /// Walks the loaded taxonomy depth-first, appending each child before descending into it,
        /// so ChildTaxonomies keeps the order of taxonomyData.Taxonomy. When includeItems is true,
        /// every folder at every level makes its own GetList call filtered only by TaxonomyId. For
        /// example, a root with two child folders and one grandchild costs four queries.
        /// </summary>
        private void LoadFavoriteTaxonomy(FavoriteTaxonomyData favoriteTaxData, TaxonomyData taxonomyData, bool includeItems)
        {
            if (taxonomyData.Taxonomy != null)
            {
                foreach (TaxonomyData aTaxonomyData in taxonomyData.Taxonomy)
                {
                    FavoriteTaxonomyData childTaxonomyData = new FavoriteTaxonomyData() { Description = aTaxonomyData.Description, Id = aTaxonomyData.Id, Name = aTaxonomyData.Name, ParentId = aTaxonomyData.ParentId };
                    favoriteTaxData.ChildTaxonomies.Add(childTaxonomyData);
                    LoadFavoriteTaxonomy(childTaxonomyData, aTaxonomyData, includeItems);
                }
            }

            if (includeItems)
            {
                FavoriteItemCriteria itemCriteria = new FavoriteItemCriteria();
                itemCriteria.AddFilter(FavoriteItemProperty.TaxonomyId, CriteriaFilterOperator.EqualTo, favoriteTaxData.Id);
                favoriteTaxData.Items = this.FavoriteManager.GetList(itemCriteria);
            }
        }

        private void CheckLogin()
        {
            // A user id of exactly 1 passes without further checks. Any other user must have a
            // positive id and an IsMembershipUser value of 0.
            if (RequestInformation.UserId != 1)
            {
                if (RequestInformation.UserId <= 0 || RequestInformation.IsMembershipUser != 0)
                {
                    throw new CmsException(this.GetMessage("com: user does not have permission"));
                }
            }
        }

        private bool CanViewUsersTaxonomy(long userId)
        {
            // The filter describes the current user as a user-type role member and is passed by
            // ref to IsARoleMember.
            RoleMemberData filter = new RoleMemberData();
            filter.MemberId = RequestInformation.UserId;
            filter.MemberType = RoleMemberData.RoleMemberType.User;
            // InternalAdmin or a SiteAdmin role member may view any user's folder; everyone else
            // gets the DAL's answer for this target and caller pair.
            if (RequestInformation.UserId == EkConstants.InternalAdmin || this.Content.IsARoleMember((long)EkEnumeration.CmsRoleIds.SiteAdmin, ref filter)) { return true; }
            return this.FavoriteFolderDal.CanViewUserProfile(userId, RequestInformation.UserId);

        }
        #endregion Helpers

        #endregion Methods

        #region Strategy
        /// <summary>
        /// Loaded once per manager from ObjectFactory under the "FavoriteTaxonomy" key.
        /// </summary>
        protected List<FavoriteTaxonomyStrategy> FavoriteTaxonomyStrategyList
        {
            get
            {
                if (this._favoriteTaxonomyStrategyList == null)
                {
                    this._favoriteTaxonomyStrategyList = ObjectFactory.GetStrategyList<FavoriteTaxonomyStrategy>("FavoriteTaxonomy");
                }

                return this._favoriteTaxonomyStrategyList;
            }
        }

        protected void OnAfterDeleteFavoriteTaxonomy(long id)
        {
            foreach (FavoriteTaxonomyStrategy strategy in this.FavoriteTaxonomyStrategyList)
            {
                // Each strategy receives its own CmsEventArgs holding the deleted folder id.
                CmsEventArgs args = new CmsEventArgs(id, this.RequestInformation);
                strategy.OnAfterDeleteFavoriteTaxonomy(id, args);
            }
        }

        protected void OnAfterUpdateFavoriteTaxonomy(FavoriteTaxonomyData favoriteTaxonomyData)
        {
            foreach (FavoriteTaxonomyStrategy strategy in this.FavoriteTaxonomyStrategyList)
            {
                // Strategies share the favoriteTaxonomyData instance that Update returns, so
                // changes a strategy makes are visible to the caller.
                CmsEventArgs args = new CmsEventArgs(favoriteTaxonomyData.Id, this.RequestInformation);
                strategy.OnAfterUpdateFavoriteTaxonomy(favoriteTaxonomyData, args);
            }
        }
        #endregion Strategy
    }
}
