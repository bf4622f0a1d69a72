/*
 * Deletes a catalog entry through the general content delete behavior. For entries whose status
 * belongs to the current content language, it then discards pending user changes to the entry and
 * its prices. Delete first asks the content layer for approval info, and only when some exists
 * does it read the entry status and decide whether cleanup is needed. After the content delete, it
 * checks that the entry still exists in the status language before running a fixed check-out,
 * check-in, submit and status-sync sequence. Collaborators are created lazily from the request
 * information, which must be set before any of them is used.
 */
using System;
using System.Linq;

using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Behaviors;
using Jallavik.Cms.Common.Behaviors.Content;
using Jallavik.Cms.Content.Behaviors;
using sysData = System.Data;

namespace Jallavik.Cms.Commerce.Catalog.Behaviors
{
    public class DeleteEntryBehavior : IDeleteBehavior
    {
        #region Fields
        /// <summary>
        /// Request context shared by every collaborator; the lazy getters below refuse to run while
        /// it is null.
        /// </summary>
        private EkRequestInformation _requestInformationInstance;
        private CatalogDal _catalogDalInstance;
        private Pricing _pricingService;
        private CatalogEntry _catalog;
        private Content.EkContent _content;
        #endregion

        #region Properties

        /// <summary>
        /// Built on first use from the request information and reused afterwards; the setter lets a
        /// subclass substitute its own instance. The null check on the request information comes
        /// first, so the getter throws InvalidOperationException while it is null, even if an
        /// instance was already assigned.
        /// </summary>
        protected Pricing PricingService
        {
            get
            {
                if (null == _requestInformationInstance)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_pricingService == null)
                {
                    _pricingService = new Pricing(_requestInformationInstance);
                }
                return _pricingService;
            }
            set
            {
                _pricingService = value;
            }
        }

        /// <summary>
        /// Same lazy pattern as PricingService: it throws while the request information is null,
        /// otherwise it builds the catalog data access object once and caches it.
        /// </summary>
        protected CatalogDal CatalogDataAccessLayer
        {
            get
            {
                if (null == _requestInformationInstance)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_catalogDalInstance == null)
                {
                    _catalogDalInstance = new CatalogDal(_requestInformationInstance);
                }
                return _catalogDalInstance;
            }
            set
            {
                _catalogDalInstance = value;
            }
        }

        /// <summary>
        /// Lazily built content API, used by Delete to read approval info; it throws under the same
        /// condition as the other getters.
        /// </summary>
        protected Content.EkContent Content
        {
            get
            {
                if (null == _requestInformationInstance)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_content == null)
                {
                    _content = new Content.EkContent(_requestInformationInstance);
                }
                return _content;
            }
            set
            {
                _content = value;
            }
        }

        protected EkRequestInformation RequestInformation
        {
            get
            {
                return _requestInformationInstance;
            }
            set
            {
                _requestInformationInstance = value;
            }
        }
        #endregion

        #region Constructors
        /// <summary>
        /// Leaves the request information null, so Delete fails at its first lazy getter unless a
        /// subclass sets RequestInformation first.
        /// </summary>
        public DeleteEntryBehavior() { }
        /// <summary>
        /// ValidateRI receives the field by reference, so it may replace the stored request
        /// information.
        /// </summary>
        public DeleteEntryBehavior(EkRequestInformation requestInformation)
        {
            _requestInformationInstance = requestInformation;
            EkRequestInformation.ValidateRI(ref _requestInformationInstance);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Runs entirely in the caller's transaction, and any exception is logged and rethrown. The
        /// transaction is cast to DbTransaction for the pricing calls, so during cleanup it must be
        /// a DbTransaction or null, or an InvalidCastException results.
        /// </summary>
        public void Delete(Int64 id, sysData.IDbTransaction transaction)
        {
            EntryStatusData entryStatusData = null;
            Microsoft.VisualBasic.Collection entryInfo = null;
            bool bIsEntryDisabled = false;

            try
            {
                entryInfo = this.Content.GetCurrentApprovalInfoByIDv1_1(id);
                // Status is read only when approval info exists; otherwise the flag stays false
                // and only the content delete happens.
                if (null != entryInfo && entryInfo.Count > 0)
                {
                    _catalog = new CatalogEntry(RequestInformation);
                    entryStatusData = _catalog.GetEntryStatus(id, transaction);
                    // Example: with ContentLanguage 5, a StatusLanguage of 5 or 0 sets the flag,
                    // while a StatusLanguage of 7 leaves it false.
                    bIsEntryDisabled = (entryStatusData.StatusLanguage == RequestInformation.ContentLanguage || entryStatusData.StatusLanguage == 0);
                }
                // The content delete always runs, and it runs before any cleanup.
                new DeleteContentBehavior(RequestInformation).Delete(id, transaction);

                // discard any user changes to the current catalog entry
                if (bIsEntryDisabled && null != entryInfo && entryInfo.Count > 0)
                {
                    // After the delete, the entry may be gone in its status language; the flag
                    // becomes the result of this lookup, so cleanup is skipped when nothing is
                    // left to clean.
                    bIsEntryDisabled = CatalogDataAccessLayer.DoesCatalogEntryExist(id, entryStatusData.StatusLanguage);
                }
                if (bIsEntryDisabled)
                {
                    // Order of steps: check out entry and prices, check them back in, drop the
                    // saved audit record, submit entry and prices with status "S", then update
                    // history and sync status for the current language.
                    CatalogDataAccessLayer.CheckOutEntry(id, RequestInformation.UserId);
                    PricingService.CheckoutEntryPrices(id);
                    CatalogDataAccessLayer.CheckInEntry(id, RequestInformation.UserId, transaction);
                    PricingService.CheckinEntryPrices(id, (sysData.Common.DbTransaction)transaction);

                    CatalogDataAccessLayer.DeleteSavedEntryAuditRecord(id, transaction);
                    CatalogDataAccessLayer.SubmitEntry(id, RequestInformation.UserId, "S", "", transaction);
                    PricingService.SubmitEntryPrices(id, (sysData.Common.DbTransaction)transaction);
                    CatalogDataAccessLayer.UpdateHistoryRecord(id, RequestInformation.ContentLanguage, transaction);
                    CatalogDataAccessLayer.SynchStatus(id, RequestInformation.ContentLanguage, transaction);
                }
            }
            catch (Exception ex)
            {
                // The bare throw keeps the original stack trace after logging.
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This function is used to replace the current values with the entry_version data.
        /// </summary>
        /// <param name="entry"></param>
        /// <param name="entry_version"></param>
        /// <returns></returns>
        private EntryData RestoreEntryValues(EntryData entry, EntryData entry_version)
        {
            entry.Attributes = entry_version.Attributes;
            entry.Comment = "Restored from version " + entry_version.VersionId.ToString();
            entry.Dimensions = entry_version.Dimensions;
            entry.FolderId = entry_version.FolderId;
            entry.Html = entry_version.Html;
            entry.Image = entry_version.Image;
            entry.IsArchived = entry_version.IsArchived;
            entry.IsBuyable = entry_version.IsBuyable;
            entry.IsMarkedForDeletion = entry_version.IsMarkedForDeletion;
            entry.IsPublished = entry_version.IsPublished;
            entry.LanguageId = entry_version.LanguageId;
            entry.LastEditorId = _requestInformationInstance.UserId;
            entry.Media = entry_version.Media;
            entry.Metadata = entry_version.Metadata;
            entry.Pricing = entry_version.Pricing;
            entry.QuantityMultiple = entry_version.QuantityMultiple;
            entry.Quicklink = entry_version.Quicklink;
            entry.Sku = entry_version.Sku;
            entry.Summary = entry_version.Summary;
            entry.TaxClassId = entry_version.TaxClassId;
            entry.Title = entry_version.Title;
            entry.Url = entry_version.Url;
            entry.Weight = entry_version.Weight;

            return entry;
        }
        #endregion
    }
}
