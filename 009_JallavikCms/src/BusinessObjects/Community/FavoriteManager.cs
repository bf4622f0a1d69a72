/*
 * Handles adding, updating, deleting and looking up a user's favorites, which are either content
 * items filed under a favorites directory or stand-alone links with a title, URL and description.
 * Writes for content favorites and for link creation go through EkContent, while reads and general
 * updates go through a FavoritesDal created on first use from the request information. Add, Update
 * and Delete reject a request whose user id is 0 before doing any other work. After Update or
 * Delete, every strategy registered under "Favorite" is notified in list order, and that strategy
 * list is loaded once per manager.
 */
namespace Jallavik.Cms.BusinessObjects.Community
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Jallavik.Cms.Community.Data;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Provides business methods for managing favorites
    /// </summary>
    public class FavoriteManager : CmsBusinessObject, IFavoriteManager
    {
        /// <summary>
        /// Created lazily by the FavoritesDal property and then reused for the life of this
        /// manager.
        /// </summary>
        private FavoritesDal _favoritesDal;
        /// <summary>
        /// Null until FavoriteStrategyList first runs; then holds whatever ObjectFactory returns
        /// for the "Favorite" key.
        /// </summary>
        private List<FavoriteStrategy> _favoriteStrategyList = null;

        #region Constructors

        /// <summary>
        /// Creates an instacne of the object
        /// </summary>
        public FavoriteManager()
        {
        }

        /// <summary>
        /// Calles the constructor of the base class, passing the 
        /// Request Information object
        /// </summary>
        /// <param name="requestInformation">Request Information object</param>
        public FavoriteManager(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Builds the DAL from the RequestInformation present on first access, and later accesses
        /// return that same cached DAL. Throws InvalidObjectException if RequestInformation is
        /// still null at that point.
        /// </summary>
        private FavoritesDal FavoritesDal
        {
            get
            {
                if (null == _favoritesDal)
                {
                    if (null == this.RequestInformation)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _favoritesDal = new FavoritesDal(RequestInformation);
                }

                return _favoritesDal;
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Adds a new favorite.
        /// </summary>
        /// <param name="favoriteItemData"> favorites data.</param>
        /// <returns>A fullly populated FavoriteItemData object.</returns>
        public FavoriteItemData Add(FavoriteItemData favoriteItemData)
        {
            Log.WriteStartMethod();
            // Anonymous callers (user id 0) are refused before validation or any database call.
            if (RequestInformation.UserId == 0)
            {
                throw new Exception(this.GetMessage("com: user does not have permission"));
            }

            try
            {
                // Validation happens before EkContent is created or any item is added.
                ValidateDataObject(favoriteItemData);

                EkContent content = new EkContent(this.RequestInformation);
                if (favoriteItemData.ObjectType == FavoriteType.Content)
                {
                    // A positive TaxonomyId files the content under that favorites folder; zero or
                    // a negative value uses the overload without a folder.
                    if (favoriteItemData.TaxonomyId > 0)
                    {
                        content.AddDirectoryItem(favoriteItemData.TaxonomyId, favoriteItemData.ObjectId, favoriteItemData.UserId, EkEnumeration.CommunityType.Favorites);
                    }
                    else
                    {
                        content.AddDirectoryItem(favoriteItemData.ObjectId, favoriteItemData.UserId, EkEnumeration.CommunityType.Favorites);
                    }
                    // For content favorites the returned Id is the content id itself, which
                    // matches Delete and GetItem taking a content id for FavoriteType.Content.
                    favoriteItemData.Id = favoriteItemData.ObjectId;
                }
                else
                {
                    // Any type other than Content is stored as a link. The id returned by
                    // AddFavoriteLink becomes the item's Id, and the request's current content
                    // language is saved with it.
                    favoriteItemData.Id = content.AddFavoriteLink(favoriteItemData.UserId, favoriteItemData.TaxonomyId, this.RequestInformation.ContentLanguage, favoriteItemData.Title, favoriteItemData.Url, favoriteItemData.Description);
                }

                // The same instance that was passed in is returned with Id filled in; no
                // strategies are notified on add.
                return favoriteItemData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Update a favorite.
        /// </summary>
        /// <param name="favoriteItemData">favorites data.</param>
        /// <returns>A fullly populated FavoriteItemData object.</returns>
        public FavoriteItemData Update(FavoriteItemData favoriteItemData)
        {
            Log.WriteStartMethod();
            if (RequestInformation.UserId == 0)
            {
                throw new Exception(this.GetMessage("com: user does not have permission"));
            }

            try
            {
                ValidateDataObject(favoriteItemData);

                EkContent content = new EkContent(this.RequestInformation);
                // Only link favorites have their title, URL and description rewritten through
                // EkContent. Every type then goes through the DAL update below.
                if (favoriteItemData.ObjectType == FavoriteType.FavoriteLink)
                {
                    content.UpdateFavoriteLink(favoriteItemData.Id, favoriteItemData.UserId, favoriteItemData.Title, favoriteItemData.Url, favoriteItemData.Description);
                }

                // Runs for every type after the optional link update. Strategies are notified only
                // if both steps return without throwing.
                this.FavoritesDal.Update(favoriteItemData);
                this.OnAfterUpdateFavorite(favoriteItemData);

                return favoriteItemData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Delete favorite.
        /// </summary>
        /// <param name="id">Favorite item id or content id of a univesal item.</param>
        /// <param name="type">Favorite item type or set type to FavoriteType.Content for univesal item.</param>
        public void Delete(long id, FavoriteType type)
        {
            Log.WriteStartMethod();
            if (this.RequestInformation.UserId == 0)
            {
                throw new Exception(this.GetMessage("com: user does not have permission"));
            }

            try
            {
                EkContent content = new EkContent(RequestInformation);

                // For content favorites, id is the content id, and the removal is scoped to the
                // current user.
                if (type == FavoriteType.Content)
                {
                    content.DeleteFavoritesForUser(id, RequestInformation.UserId);
                }
                else if (type == FavoriteType.FavoriteLink)
                {
                    // GetItem already filters by the current user, so a link owned by someone else
                    // comes back null; the UserId comparison then checks the returned row again.
                    // Either failure throws the permission message without deleting anything.
                    FavoriteItemData item = this.GetItem(id, type);
                    if (item != null && item.UserId == RequestInformation.UserId)
                    {
                        content.DeleteFavoriteLink(id);
                    }
                    else
                    {
                        throw new Exception(this.GetMessage("com: user does not have permission"));
                    }
                }

                // Reached for Content, for an owned link, and for any other type. Other types
                // delete nothing but still notify the strategies.
                this.OnAfterDeleteFavorite(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a specific favorites item
        /// </summary>
        /// <param name="id">Favorite item id or content id of univesal item.</param>
        /// <param name="type">Favorite item type or set type to FavoriteType.Content for univesal item.</param>
        /// <returns>FavoritesItemData object.</returns>
        public FavoriteItemData GetItem(long id, FavoriteType type)
        {
            Log.WriteStartMethod();
            try
            {
                // The three filters combine, limiting the result to the current user's favorite
                // with this object id and type. For example, id 42 with FavoriteType.Content finds
                // the current user's favorite of content 42.
                FavoriteItemCriteria criteria = new FavoriteItemCriteria();
                criteria.AddFilter(FavoriteItemProperty.ObjectId, CriteriaFilterOperator.EqualTo, id);
                criteria.AddFilter(FavoriteItemProperty.ObjectType, CriteriaFilterOperator.EqualTo, type);
                criteria.AddFilter(FavoriteItemProperty.UserId, CriteriaFilterOperator.EqualTo, this.RequestInformation.UserId);
                List<FavoriteItemData> items = this.GetList(criteria);
                // If the DAL returns several matches, only the first in the DAL's order is
                // returned; an empty list yields null.
                if (items.Count > 0)
                {
                    return items[0];
                }

                return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a list of favorites based on the criteria
        /// </summary>
        /// <param name="criteria">Critieria object</param>
        /// <returns>Returns a fully populated list of FavoriteItemData objects.</returns>
        public List<FavoriteItemData> GetList(FavoriteItemCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                // Passes the criteria straight to the DAL; GetItem and GetListRef both end up
                // here.
                return FavoritesDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The criteria reference is never reassigned, so the caller's ref variable comes back
        /// unchanged.
        /// </summary>
        List<FavoriteItemData> IFavoriteManager.GetListRef(ref FavoriteItemCriteria criteria)
        {
            return this.GetList(criteria);
        }

        #endregion Methods

        #region Strategy
        /// <summary>
        /// Loaded from ObjectFactory on first use and cached. A null return from the factory is
        /// requested again on the next access.
        /// </summary>
        protected List<FavoriteStrategy> FavoriteStrategyList
        {
            get
            {
                if (this._favoriteStrategyList == null)
                {
                    this._favoriteStrategyList = ObjectFactory.GetStrategyList<FavoriteStrategy>("Favorite");
                }

                return this._favoriteStrategyList;
            }
        }

        protected void OnAfterDeleteFavorite(long id)
        {
            foreach (FavoriteStrategy strategy in this.FavoriteStrategyList)
            {
                // A fresh CmsEventArgs is built for each strategy, so changes one strategy makes
                // to its args are not seen by the next.
                CmsEventArgs args = new CmsEventArgs(id, this.RequestInformation);
                strategy.OnAfterDeleteFavorite(id, args);
            }
        }

        /// <summary>
        /// Each strategy receives the same favoriteItemData instance that Update returns, so a
        /// strategy that changes it also changes what the caller gets back.
        /// </summary>
        protected void OnAfterUpdateFavorite(FavoriteItemData favoriteItemData)
        {
            foreach (FavoriteStrategy strategy in this.FavoriteStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(favoriteItemData.Id, this.RequestInformation);
                strategy.OnAfterUpdateFavorite(favoriteItemData, args);
            }
        }
        #endregion Strategy
    }
}
