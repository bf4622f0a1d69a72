/*
 * Transfers ownership of a catalog entry to a given user on behalf of an administrator. It changes
 * the catalog data first and then calls the general content take-ownership behavior. The entry
 * status is read inside the caller's transaction. Both ownership changes run only when the status
 * language matches the request's content language or is zero; otherwise the call does nothing.
 * Collaborators are built lazily from the request information.
 */
using System;

using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Behaviors;
using Jallavik.Cms.Common.Behaviors.Content;
using Jallavik.Cms.Content.Behaviors;
using sysData = System.Data;

namespace Jallavik.Cms.Commerce.Catalog.Behaviors
{
    public class TakeOwnershipEntryBehavior : ITakeOwnershipBehavior
    {
        #region Fields
        /// <summary>
        /// Request context for every collaborator; the lazy getters throw InvalidOperationException
        /// while it is null.
        /// </summary>
        private EkRequestInformation _requestInformationInstance;
        private CatalogDal _catalogDalInstance;
        private Pricing _pricingService;
        private CatalogEntry _catalog;
        private Content.EkContent _content;
        #endregion

        #region Properties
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
        /// Built once from the request information and cached; a subclass may inject its own
        /// instance through the setter, but the getter still requires the request information.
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
        /// Leaves the request information null; a subclass must set RequestInformation before
        /// TakeOwnershipForAdmin is used.
        /// </summary>
        public TakeOwnershipEntryBehavior() { }
        /// <summary>
        /// ValidateRI takes the field by reference and may replace the stored request information.
        /// </summary>
        public TakeOwnershipEntryBehavior(EkRequestInformation requestInformation)
        {
            _requestInformationInstance = requestInformation;
            EkRequestInformation.ValidateRI(ref _requestInformationInstance);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Both ownership updates share the transaction, so the caller's commit or rollback covers
        /// them together. Example: ContentLanguage 5 with StatusLanguage 7 skips both updates
        /// without any error. Exceptions are logged and rethrown.
        /// </summary>
        public void TakeOwnershipForAdmin(Int64 id, long userId, sysData.IDbTransaction transaction)
        {
            EntryStatusData entryStatusData = null;

            try
            {
                _catalog = new CatalogEntry(RequestInformation);
                entryStatusData = _catalog.GetEntryStatus(id, transaction);

                if (entryStatusData.StatusLanguage == RequestInformation.ContentLanguage || entryStatusData.StatusLanguage == 0)
                {

                    // Catalog ownership is changed before content ownership, and both use the same
                    // user id.
                    CatalogDataAccessLayer.TakeOwnershipForAdmin(id, userId, transaction);
                    new TakeOwnershipContentBehavior(RequestInformation).TakeOwnershipForAdmin(id, userId, transaction);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
    }
}
