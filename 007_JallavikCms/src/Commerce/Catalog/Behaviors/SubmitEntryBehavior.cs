/*
 * Submits a catalog entry within the caller's transaction. It first decides whether the entry's
 * status language equals the request's content language. If it does, the catalog entry and its
 * prices are submitted before the generic content submit, and the history record and status are
 * updated after it. Other languages receive only the content submit. Helpers are created on first
 * use and need request information, which the parameterless constructor leaves null. Failures are
 * logged and rethrown.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Behaviors.Content;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Content;
using Jallavik.Cms.Content.Behaviors;
using System.Data;

namespace Jallavik.Cms.Commerce.Catalog.Behaviors
{
    public class SubmitEntryBehavior : ISubmitBehavior
    {
        private EkRequestInformation _requestInformationInstance;
        private CatalogDal _catalogDalInstance;
        private Pricing _pricingService;
        private CatalogEntry _catalogEntry;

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

        protected Pricing PricingService
        {
            get
            {
                if (_requestInformationInstance == null)
                {
                    throw new System.InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_pricingService == null)
                    _pricingService = new Pricing(_requestInformationInstance);

                return _pricingService;
            }
            set
            {
                _pricingService = value;
            }
        }

        protected CatalogDal CatalogDataAccessLayer
        {
            get
            {
                if (_requestInformationInstance == null)
                {
                    throw new System.InvalidOperationException("RequestInformation must be set before the object can be fully used.");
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
        /// Submit uses this property for the status lookup that decides the language branch.
        /// </summary>
        protected CatalogEntry Catalog
        {
            get
            {
                if (_requestInformationInstance == null)
                {
                    throw new System.InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_catalogEntry == null)
                    _catalogEntry = new CatalogEntry(_requestInformationInstance);

                return _catalogEntry;
            }
            set
            {
                _catalogEntry = value;
            }
        }

        public SubmitEntryBehavior() { }

        public SubmitEntryBehavior(EkRequestInformation requestInformation)
        {
            _requestInformationInstance = requestInformation;
            EkRequestInformation.ValidateRI(ref _requestInformationInstance);
        }

        public void Submit(long id, long folderId, IDbTransaction transaction)
        {
            // The short overload passes -1 as the old folder and an empty first link.
            Submit(id, folderId, -1, "", transaction);
        }

        public void Submit(long id, long folderId, long oldFolderId, string firstLink, IDbTransaction transaction)
        {
            try
            {
                // The language match is evaluated once, before any write. Both conditional blocks
                // therefore act on the same answer, whatever the calls in between change.
                bool isCurrentLanguage = (Catalog.GetEntryStatus(id, transaction).StatusLanguage == RequestInformation.ContentLanguage);

                if (isCurrentLanguage)
                {
                    // The literal status code and the empty string are passed through unchanged.
                    CatalogDataAccessLayer.SubmitEntry(id, RequestInformation.UserId, "S", "", transaction);
                    // A transaction not derived from DbTransaction causes an InvalidCastException
                    // here, after the entry submit above has already run.
                    PricingService.SubmitEntryPrices(id, (System.Data.Common.DbTransaction)transaction);
                }

                // This runs for every language and sits between the catalog submit and the history
                // update. Moving it changes which records exist when each step runs.
                new SubmitContentBehavior(RequestInformation).Submit(id, folderId, oldFolderId, firstLink, transaction);

                if (isCurrentLanguage)
                {
                    // This runs only after the content submit has returned, and only for the
                    // matching language.
                    CatalogDataAccessLayer.UpdateHistoryRecord(id, RequestInformation.ContentLanguage, transaction);
                    CatalogDataAccessLayer.SynchStatus(id, RequestInformation.ContentLanguage, transaction);
                }
            }
            catch (System.Exception ex)
            {
                Jallavik.Cms.EkException.LogException(ex);
                // The bare throw keeps the original stack trace after logging.
                throw;
            }
        }
    }
}
