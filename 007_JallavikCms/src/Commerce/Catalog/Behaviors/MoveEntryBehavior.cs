/*
 * Moves a catalog entry to another folder through the general content move behavior. When the
 * destination folder has approvals and the entry's status belongs to the current content language,
 * it also discards pending user changes to the entry and its prices. The approval lookup is keyed
 * by the destination folder, not the entry, and only a non-empty result triggers the status read.
 * After the move, a fixed check-out, check-in, submit and status-sync sequence runs in the
 * caller's transaction. Collaborators are created lazily from the request information, which must
 * be set before they are used.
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
    public class MoveEntryBehavior : IMoveBehavior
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
        /// Built on first use from the request information and cached; the setter lets a subclass
        /// inject an instance. The null check on the request information runs first, so even an
        /// injected instance cannot be read while it is null.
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
        /// Same lazy, request-checked pattern as PricingService, for the catalog data access
        /// object.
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
        /// Lazily built content API, used by Move to query folder approvals; it throws
        /// InvalidOperationException while the request information is null.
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
        /// Leaves the request information null, so Move fails at the Content getter unless a
        /// subclass sets RequestInformation first.
        /// </summary>
        public MoveEntryBehavior() { }
        /// <summary>
        /// ValidateRI takes the field by reference and may replace the stored request information.
        /// </summary>
        public MoveEntryBehavior(EkRequestInformation requestInformation)
        {
            _requestInformationInstance = requestInformation;
            EkRequestInformation.ValidateRI(ref _requestInformationInstance);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Convenience overload that passes false for both the community override and the
        /// set-original-folder flags.
        /// </summary>
        public void Move(Int64 id, Int64 folderId, sysData.IDbTransaction transaction)
        {
            Move(id, folderId, transaction, false, false);
        }
        /// <summary>
        /// The two flags are only forwarded to MoveContentBehavior and are not inspected here.
        /// Exceptions are logged and rethrown with their stack trace kept.
        /// </summary>
        public void Move(Int64 id, Int64 folderId, sysData.IDbTransaction transaction, bool bCommunityOverride, bool bSetOriginalFolder)
        {
            EntryStatusData entryStatusData = null;
            Microsoft.VisualBasic.Collection entryApprovalInfo = null;
            Microsoft.VisualBasic.Collection parameters = null;
            bool bIsEntryDisabled = false;

            try
            {
                // The approval query takes a keyed collection: "ItemID" carries the destination
                // folder id and "RequestType" is "folder", so approvals are looked up for the
                // folder the entry is moving into.
                parameters = new Microsoft.VisualBasic.Collection();
                parameters.Add(folderId, "ItemID");
                parameters.Add("folder", "RequestType");
                entryApprovalInfo = this.Content.GetItemApprovalsv2_0(parameters);
                if (null != entryApprovalInfo && entryApprovalInfo.Count > 0)
                {
                    _catalog = new CatalogEntry(RequestInformation);
                    entryStatusData = _catalog.GetEntryStatus(id, transaction);
                    // Example: with ContentLanguage 5, a StatusLanguage of 0 sets the flag, while
                    // a StatusLanguage of 7 leaves it false and the move happens without cleanup.
                    bIsEntryDisabled = (entryStatusData.StatusLanguage == RequestInformation.ContentLanguage || entryStatusData.StatusLanguage == 0);
                }

                // The move always runs, before any cleanup and in the same transaction.
                new MoveContentBehavior(RequestInformation).Move(id, folderId, transaction, bCommunityOverride, bSetOriginalFolder);

                // discard any user changes to the current catalog entry
                if (bIsEntryDisabled)
                {
                    // Unlike the delete path, there is no existence check here; cleanup runs
                    // whenever the flag was set before the move. Steps: check out entry and
                    // prices, check them back in, drop the saved audit record, submit with status
                    // "S", then update history and sync status.
                    CatalogDataAccessLayer.CheckOutEntry(id, RequestInformation.UserId);
                    PricingService.CheckoutEntryPrices(id);
                    CatalogDataAccessLayer.CheckInEntry(id, RequestInformation.UserId, transaction);
                    // The cast requires the transaction to be a DbTransaction or null; any other
                    // IDbTransaction type raises InvalidCastException.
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
                // Logs the failure, then the bare throw rethrows the original exception.
                EkException.LogException(ex);
                throw;
            }
            finally
            {
                entryApprovalInfo = null;
                parameters = null;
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
