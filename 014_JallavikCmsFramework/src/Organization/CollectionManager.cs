/*
 * Exposes content collection operations (create, update, delete, membership changes, item ordering
 * and lookup) as a thin layer over an ICollectionManager service. The service is created on first
 * use from ObjectFactory with the current RequestInformation and reused for the life of the
 * instance. Each public method passes its arguments through unchanged and returns the service's
 * result. On any exception it logs through EkException.LogException and rethrows, so the original
 * stack trace is kept.
 */
using Jallavik.Cms.Organization;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Organization
{
    public class CollectionManager : CmsApi<CollectionManager>
    {
        /// <summary>
        /// Cached service that stays null until CollectionManagerService is first read.
        /// </summary>
        private ICollectionManager _collectionManagerService;

        public CollectionManager() : base() { }
        public CollectionManager(ApiAccessMode mode) : base(mode) { }

        protected ICollectionManager CollectionManagerService
        {
            get
            {
                // The factory runs only while the field is null, so the RequestInformation in
                // effect at first access is the one bound to the service. If the factory returns
                // null, the next read calls it again.
                return _collectionManagerService ?? (_collectionManagerService = ObjectFactory.GetCollectionManager(RequestInformation));
            }
        }

        public ContentCollectionData Add(ContentCollectionData contentCollectionData)
        {
            try
            {
                return CollectionManagerService.Add(contentCollectionData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw rethrows the same exception after logging, so callers still see the
                // service's failure with its stack trace intact; each method below repeats this
                // shape.
                throw;
            }
        }

        public ContentCollectionData Update(ContentCollectionData contentCollectionData)
        {
            try
            {
                return CollectionManagerService.Update(contentCollectionData);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                CollectionManagerService.Delete(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void AddContent(long collectionId, long contentId)
        {
            try
            {
                CollectionManagerService.AddContent(collectionId, contentId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void DeleteContent(long collectionId, long contentId)
        {
            try
            {
                CollectionManagerService.DeleteContent(collectionId, contentId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The ID sequence is forwarded as given; no check for null, empty or duplicate IDs is made
        /// here, so their handling is left to the service.
        /// </summary>
        public void UpdateItemOrder(long collectionId, IEnumerable<long> contentIdlist)
        {
            try
            {
                CollectionManagerService.UpdateItemOrder(collectionId, contentIdlist);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public ContentCollectionData GetItem(long id)
        {
            try
            {
                return CollectionManagerService.GetItem(id);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<ContentCollectionData> GetList(CollectionCriteria criteria)
        {
            try
            {
                return CollectionManagerService.GetList(criteria);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
