/*
 * Exposes friend taxonomies by forwarding add, update, delete, item, tree and per-user requests to
 * a service obtained from ObjectFactory.GetFriendFolderManager. Every public method logs any
 * exception through EkException.LogException and rethrows it with its stack intact. The service is
 * built from RequestInformation on the first read of FriendsFolderManagerService and reused by
 * later calls on this instance.
 */
using Jallavik.Cms.Community;
using static Jallavik.Cms.ObjectFactory;
using System;

namespace Jallavik.Cms.Framework.Community
{
    /// <summary>
    /// Provides access to Friend Taxonomies.
    /// </summary>
    public class FriendsTaxonomyManager : CmsApi<FriendsTaxonomyManager>
    {
        /// <summary>
        /// Holds the service after first use. Despite the missing Service suffix, this is the
        /// object that every public method calls.
        /// </summary>
        private IFriendsTaxonomyManager _friendsFolderManager;

        public FriendsTaxonomyManager()
            : base()
        {
        }
        /// <summary>
        /// Passes the access mode to the base class. Creating the service still waits until first
        /// use.
        /// </summary>
        public FriendsTaxonomyManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IFriendsTaxonomyManager FriendsFolderManagerService
        {
            get
            {
                // ObjectFactory is called only while the field is null, which means once per
                // manager.
                if (_friendsFolderManager == null)
                    return _friendsFolderManager = ObjectFactory.GetFriendFolderManager(RequestInformation);
                else
                    return _friendsFolderManager;
            }
        }

        public FriendTaxonomyData Add(FriendTaxonomyData friendTaxonomyData)
        {
            try
            {
                return FriendsFolderManagerService.Add(friendTaxonomyData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public FriendTaxonomyData Update(FriendTaxonomyData friendTaxonomyData)
        {
            try
            {
                return FriendsFolderManagerService.Update(friendTaxonomyData);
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
                FriendsFolderManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public FriendTaxonomyData GetItem(long id)
        {
            try
            {
                return FriendsFolderManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// depth, includeItems and pagingInfo pass through unchecked. Zero, negative or null values
        /// are handled, or rejected, by the service.
        /// </summary>
        public FriendTaxonomyData GetTree(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            try
            {
                return FriendsFolderManagerService.GetTree(id, depth, includeItems, pagingInfo);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes a user id rather than a taxonomy id and returns the service's result unchanged.
        /// </summary>
        public FriendTaxonomyData GetUserTaxonomy(long userId)
        {
            try
            {
                return FriendsFolderManagerService.GetUserTaxonomy(userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
