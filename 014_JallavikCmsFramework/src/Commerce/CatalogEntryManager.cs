/*
 * Manages catalog entries through an ICatalogEntryManager service: add, update, delete, the
 * check-in, check-out, cancel and submit steps, version restore, inventory on/off, single lookup
 * and two criteria-based lists. Every operation runs only while IsCommerceEnabled is true. When it
 * is false, lookups return null and commands return without effect. Update calls this class's own
 * CheckOut before saving, so an update always goes through the same gate and logging as a direct
 * CheckOut. Every exception is logged through EkException.LogException and rethrown with throw;.
 */
namespace Jallavik.Cms.Framework.Commerce
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Commerce;
    using System.Collections.Generic;


    public class CatalogEntryManager : CmsApi<CatalogEntryManager>
    {
        /// <summary>
        /// Cached service, created on first access and then reused.
        /// </summary>
        private ICatalogEntryManager _catalogEntryservice;

        public CatalogEntryManager() { }
        public CatalogEntryManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// Built once from RequestInformation on the first read. Later reads skip the factory.
        /// </summary>
        protected ICatalogEntryManager CatalogEntryService
        {
            get
            {
                if (_catalogEntryservice == null)
                {
                    _catalogEntryservice = ObjectFactory.GetCatalogEntryManager(RequestInformation);
                }
                return _catalogEntryservice;
            }
        }

        public EntryData Add(EntryData entryData)
        {
            // Remains null when commerce is disabled, so null from Add means nothing was sent to
            // the service.
            EntryData returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = CatalogEntryService.Add(entryData);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Takes the entry through CheckOut and then saves it. This method does not call CheckIn,
        /// so check-in is a separate step for the caller.
        /// </summary>
        public EntryData Update(EntryData entryData)
        {
            EntryData returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    // Runs before the save, keyed by the entry's own Id. entryData must be
                    // non-null, otherwise reading Id throws a NullReferenceException, which the
                    // catch below logs and rethrows. If CheckOut fails, its own handler logs the
                    // exception, and this catch logs it a second time before rethrowing.
                    CheckOut(entryData.Id);
                    // Reached only if CheckOut returned normally. An exception there skips the
                    // save.
                    returnValue = CatalogEntryService.Update(entryData);
                }
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long entryId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    // Inside the commerce gate, so a disabled site gets no exception and no
                    // deletion.
                    CatalogEntryService.Delete(entryId);
                }
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This manager keeps no workflow state. CheckIn, CheckOut, Cancel and Submit are each
        /// forwarded alone, so the order of these calls is up to the caller and the service.
        /// </summary>
        public void CheckIn(long entryId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CatalogEntryService.CheckIn(entryId);
                }
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void CheckOut(long entryId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CatalogEntryService.CheckOut(entryId);
                }
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Cancel(long entryId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CatalogEntryService.Cancel(entryId);
                }
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Submit(long entryId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CatalogEntryService.Submit(entryId);
                }
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// versionId is forwarded with entryId unchanged. This wrapper does not check that the
        /// version belongs to the entry.
        /// </summary>
        public void Restore(long entryId, long versionId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CatalogEntryService.Restore(entryId, versionId);
                }
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Disabling and enabling inventory are two separate calls with the same commerce gate.
        /// Neither one reads the current inventory state first.
        /// </summary>
        public void DisableInventory(long entryId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CatalogEntryService.DisableInventory(entryId);
                }
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        public void EnableInventory(long entryId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CatalogEntryService.EnableInventory(entryId);
                }
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        public EntryData GetItem(long entryId)
        {
            EntryData returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = CatalogEntryService.GetItem(entryId);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Overload taking CatalogEntryCriteria. The one below takes EntryAttributeCriteria, and
        /// the compiler picks by the argument's declared type. Both return null when commerce is
        /// disabled.
        /// </summary>
        public List<EntryData> GetList(CatalogEntryCriteria criteria)
        {
            List<EntryData> returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = CatalogEntryService.GetList(criteria);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The attribute-based criteria go to the service's matching GetList overload with the same
        /// null-when-disabled rule.
        /// </summary>
        public List<EntryData> GetList(EntryAttributeCriteria criteria)
        {
            List<EntryData> returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = CatalogEntryService.GetList(criteria);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
