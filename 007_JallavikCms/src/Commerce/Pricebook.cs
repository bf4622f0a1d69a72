// ReSharper disable CheckNamespace
namespace Jallavik.Cms.Commerce
{
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms.Commerce.Data;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO.LicenseManager;
    using Jallavik.Cms.User;
    using Jallavik.Cms.Workarea;

    /// <summary>
    /// Represents a collection of prices that can be assigned to products or users
    /// </summary>
    public class Pricebook : CommerceBaseObject, IPricebook
    {
        #region Members
        private Pricing _pricingService;
        protected PricebookDal PricebookDalinstance;
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="Pricebook"/> class
        /// </summary>
        public Pricebook() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="Pricebook"/> class
        /// </summary>
        /// <param name="requestInformation">The EkRequestInformaiton object</param>
        public Pricebook(EkRequestInformation requestInformation)
            : base(requestInformation) { }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the <see cref="Pricebook"/> DAL Object
        /// </summary>
        internal PricebookDal PricebookDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new System.InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (PricebookDalinstance == null)
                {
                    PricebookDalinstance = new PricebookDal(RequestInformation);
                }

                return PricebookDalinstance;
            }
        }

        /// <summary>
        /// Gets or sets an instance of the Pricing Service
        /// </summary>
        protected Pricing PricingService
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new System.InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }

                if (_pricingService == null)
                {
                    _pricingService = new Pricing(RequestInformation);
                }

                return _pricingService;
            }

            set
            {
                _pricingService = value;
            }
        }
        #endregion

        #region Public CRUD Methods

        /// <summary>
        /// Adds a <see cref="PricebookData"/> object to the database
        /// </summary>
        /// <param name="pricebookData">The <see cref="PricebookData"/> object to add</param>
        /// <returns>The updated <see cref="PricebookData"/> object</returns>
        /// <exception cref="Cms.Common.CmsException">If user isn't a role commerce-admin</exception>
        public PricebookData Add(PricebookData pricebookData)
        {
            if (false == PricebookSecurity.CanAdd(pricebookData, RequestInformation))
            {
                throw new CmsException(MessageRef.GetMessage("err not role commerce-admin"));
            }

            var id = PricebookDal.Add(pricebookData);
            pricebookData.Id = id;

            return pricebookData;

        }
        
        /// <summary>
        /// Updates a <see cref="PricebookData"/> in the database
        /// </summary>
        /// <param name="pricebookData">The <see cref="PricebookData"/> object to update</param>
        /// <returns>The updated <see cref="PricebookData"/> object</returns>
        /// <exception cref="Cms.Common.CmsException">If user isn't a role commerce-admin</exception>
        public PricebookData UpDate(PricebookData pricebookData)
        {
            if (false == PricebookSecurity.CanUpdate(pricebookData, RequestInformation))
            {
                throw new CmsException(MessageRef.GetMessage("err not role commerce-admin"));
            }

            PricebookDal.UpDate(pricebookData);

            return pricebookData;
        }

        /// <summary>
        /// Gets a <see cref="PricebookData"/> object by identifier
        /// </summary>
        /// <param name="pricebookId">The identifier of the <see cref="PricebookData"/> object to retrieve</param>
        /// <returns>The <see cref="PricebookData"/> specified</returns>
        public PricebookData GetPricebook(long pricebookId)
        {
            Criteria<PricebookProperty> criteria = new Criteria<PricebookProperty>();
            criteria.AddFilter(PricebookProperty.PricebookId, CriteriaFilterOperator.EqualTo, pricebookId);
            var list = GetList(criteria);
            
            if (list.Count == 1) 
            {
                return list[0];
            }
            else 
            {
                return null;
            }
        }

        /// <summary>
        /// Gets a list of <see cref="PricebookData"/> objects
        /// </summary>
        /// <param name="criteria">The criteria options to use for sorting and filtering a list of <see cref="PricebookData"/> objects</param>
        /// <returns>A list of <see cref="PricebookData"/> objects</returns>
        public List<PricebookData> GetList(Criteria<PricebookProperty> criteria)
        {
            return PricebookDal.GetList(criteria);
        }

        /// <summary>
        /// Deletes a <see cref="PricebookData"/> object by ID
        /// </summary>
        /// <param name="pricebookId">The ID of the <see cref="PricebookData"/> object to delete</param>
        /// <exception cref="Cms.Common.CmsException">If user isn't a role commerce-admin</exception>
        public void Delete(long pricebookId)
        {
            if (false == PricebookSecurity.CanDelete(pricebookId, RequestInformation))
            {
                throw new CmsException(MessageRef.GetMessage("err not role commerce-admin"));
            }

            PricebookDal.Delete(pricebookId);
        }

        /// <summary>
        /// Gets the enabled state of a pricebook
        /// </summary>
        /// <param name="pricebookId">The ID of the <see cref="PricebookData"/> object</param>
        /// <returns>true if the pricebook is enabled, false if it's disabled</returns>
        public bool IsEnabled(long pricebookId)
        {
            PricebookData pricebook = null;
            pricebook = this.GetPricebook(pricebookId);

            return pricebook == null || pricebook.IsEnabled;
        }

        public decimal GetCurrentUserPricebookPrice(long entryid, long currencyid)
        {
            var entryPricebookDataEntries = PricingService.GetEntryPricebookData(entryid, currencyid).Where(p => p.PricebookId.Equals(UserContext.GetCurrentUserPricebookId())).Take(1).ToList();
            if (entryPricebookDataEntries != null && entryPricebookDataEntries.Count > 0)
            {
                return entryPricebookDataEntries[0].PricebookPrice;
            }
            else
                return -1;

        }

        public bool IsApplicabletoCurrentUser(long entryId, long currencyid)
        {
            var entryPricebookDataEntries = PricingService.GetEntryPricebookData(entryId, currencyid).Where(p => p.PricebookId.Equals(UserContext.GetCurrentUserPricebookId())).Take(1).ToList();
            if (entryPricebookDataEntries != null && entryPricebookDataEntries.Count > 0)
            {
                if ((entryPricebookDataEntries[0].PricebookId > 0) && IsEnabled(entryPricebookDataEntries[0].PricebookId))
                    return true;
            }
            return false;

        }


#endregion

    }
}
