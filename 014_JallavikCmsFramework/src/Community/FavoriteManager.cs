/*
 * Exposes favorite items by forwarding add, update, delete, single-item and list requests to a
 * favorites service. Every public method logs any exception through EkException.LogException and
 * rethrows it with its original stack. The service is created from RequestInformation on first use
 * and reused by later calls on the same instance.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using static Jallavik.Cms.ObjectFactory;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Community
{
    /// <summary>
    /// Provides access to FavoriteItems.
    /// </summary>
    public class FavoriteManager : CmsApi<FavoriteManager>
    {
        /// <summary>
        /// Holds the lazily created service. It is null until FavoriteManagerService is first read.
        /// </summary>
        private IFavoriteManager _favoritesManagerService;

        public FavoriteManager()
            : base()
        {
        }

        public FavoriteManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IFavoriteManager FavoriteManagerService
        {
            get
            {
                // Creates the service only once per manager. A later change in RequestInformation
                // does not rebuild it.
                if (_favoritesManagerService == null)
                    return _favoritesManagerService = ObjectFactory.GetFavoriteManager(RequestInformation);
                else
                    return _favoritesManagerService;
            }
        }

        public FavoriteItemData Add(FavoriteItemData favoriteItemData)
        {
            try
            {
                return FavoriteManagerService.Add(favoriteItemData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public FavoriteItemData Update(FavoriteItemData favoriteItemData)
        {
            try
            {
                return FavoriteManagerService.Update(favoriteItemData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Unlike Add and Update, this needs a FavoriteType together with the id. Both are passed
        /// to the service as given.
        /// </summary>
        public void Delete(long id, FavoriteType type)
        {
            try
            {
                FavoriteManagerService.Delete(id, type);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Needs the same id-and-type pair as Delete. The result comes straight from the service.
        /// </summary>
        public FavoriteItemData GetItem(long id, FavoriteType type)
        {
            try
            {
                return FavoriteManagerService.GetItem(id, type);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<FavoriteItemData> GetList(FavoriteItemCriteria criteria)
        {
            try
            {
                return FavoriteManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
