/*
 * Checks in a catalog entry inside the caller's transaction. The generic content check-in always
 * runs first. The catalog entry record, its prices and the saved audit record are then handled
 * only when the entry's status language equals the request's content language. The data-access and
 * pricing helpers are built on first use from the request information. The parameterless
 * constructor leaves that information null, so CheckIn throws InvalidOperationException until
 * RequestInformation is assigned.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Behaviors.Content;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Content.Behaviors;
using System;
using System.Data;

namespace Jallavik.Cms.Commerce.Catalog.Behaviors
{
    public class CheckInEntryBehavior : ICheckInBehavior
    {
        private EkRequestInformation _requestInformationInstance;
        private CatalogDal _catalogDalInstance;
        private Pricing _pricingService;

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

        /// <summary>
        /// The getter checks for request information even when an instance was assigned through the
        /// setter. It creates a Pricing object only when none is cached.
        /// </summary>
        protected Pricing PricingService
        {
            get
            {
                if (_requestInformationInstance == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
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
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_catalogDalInstance == null)
                    _catalogDalInstance = new CatalogDal(_requestInformationInstance);

                return _catalogDalInstance;
            }
            set
            {
                _catalogDalInstance = value;
            }
        }

        public CheckInEntryBehavior()
        {
        }

        public CheckInEntryBehavior(EkRequestInformation requestInformation)
        {
            _requestInformationInstance = requestInformation;
            // The field is passed by ref, so ValidateRI can replace the stored instance as well as
            // inspect it.
            EkRequestInformation.ValidateRI(ref _requestInformationInstance);
        }

        public void CheckIn(long id, IDbTransaction transaction)
        {
            // An empty asset file name is passed on, so both overloads share one path.
            CheckIn(id, "", transaction);
        }

        public void CheckIn(long id, string assetFileName, IDbTransaction transaction)
        {
            // Content check-in runs for every language, before any catalog-specific step.
            new CheckInContentBehavior(RequestInformation).CheckIn(id, transaction);

            // Other languages stop after the content check-in, with no change to entry, price or
            // audit records.
            if (CatalogDataAccessLayer.GetEntryStatus(id, transaction).StatusLanguage == RequestInformation.ContentLanguage)
            {
                CatalogDataAccessLayer.CheckInEntry(id, RequestInformation.UserId, transaction);
                // The cast needs a transaction derived from DbTransaction; any other
                // IDbTransaction raises InvalidCastException here, after the entry check-in above
                // has already run.
                PricingService.CheckinEntryPrices(id, (System.Data.Common.DbTransaction)transaction);

                // This runs last and only in the matching language, after both check-in calls have
                // returned.
                CatalogDataAccessLayer.DeleteSavedEntryAuditRecord(id, transaction);
            }
        }
    }
}
