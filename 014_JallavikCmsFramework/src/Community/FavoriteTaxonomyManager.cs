/*
 * Exposes favorite taxonomies by forwarding add, update, delete, item, tree and per-user requests
 * to a service obtained from ObjectFactory.GetFavoriteFolderManager. Every public method logs an
 * exception through EkException.LogException and rethrows it unchanged. The service is built from
 * RequestInformation the first time FavoriteFolderManagerService is read and then kept for the
 * life of this manager.
 */
using Jallavik.Cms.Community;
using static Jallavik.Cms.ObjectFactory;
using System;

namespace Jallavik.Cms.Framework.Community
{
    /// <summary>
    /// Provides access to Favorite Taxonomies.
    /// </summary>
    public class FavoriteTaxonomyManager : CmsApi<FavoriteTaxonomyManager>
    {
        /// <summary>
        /// Lazily filled service reference. Its name says folder while the class says taxonomy, but
        /// both refer to this one service.
        /// </summary>
        private IFavoriteTaxonomyManager _favoriteFolderManagerService;

        public FavoriteTaxonomyManager()
            : base()
        {
        }

        public FavoriteTaxonomyManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IFavoriteTaxonomyManager FavoriteFolderManagerService
        {
            get
            {
                // The assignment inside the return caches and returns the new service together, so
                // later reads skip ObjectFactory.
                if (_favoriteFolderManagerService == null)
                    return _favoriteFolderManagerService = ObjectFactory.GetFavoriteFolderManager(RequestInformation);
                else
                    return _favoriteFolderManagerService;
            }
        }

        public FavoriteTaxonomyData Add(FavoriteTaxonomyData favoriteTaxonomyData)
        {
            try
            {
                return FavoriteFolderManagerService.Add(favoriteTaxonomyData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public FavoriteTaxonomyData Update(FavoriteTaxonomyData favoriteTaxonomyData)
        {
            try
            {
                return FavoriteFolderManagerService.Update(favoriteTaxonomyData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                FavoriteFolderManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public FavoriteTaxonomyData GetItem(long id)
        {
            try
            {
                return FavoriteFolderManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// depth, includeItems and pagingInfo are forwarded without checks. A zero or negative
        /// depth, or a null pagingInfo, reaches the service as given, and the service decides what
        /// they mean.
        /// </summary>
        public FavoriteTaxonomyData GetTree(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            try
            {
                return FavoriteFolderManagerService.GetTree(id, depth, includeItems, pagingInfo);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Looks up by user id rather than taxonomy id. Whatever the service returns, null
        /// included, is passed back unchanged.
        /// </summary>
        public FavoriteTaxonomyData GetUserTaxonomy(long userId)
        {
            try
            {
                return FavoriteFolderManagerService.GetUserTaxonomy(userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
