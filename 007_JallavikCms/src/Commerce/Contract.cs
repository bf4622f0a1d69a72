namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms;
    using Jallavik.Cms.Commerce.Data;
    using Jallavik.Cms.Common;

    using Jallavik.Cms.Content;

    /// <summary>
    /// This object represents a contract.
    /// </summary>
    public class Contract : CommerceBaseObject, IContract
    {
        #region Members

        protected ContractDal ContractDalInstance;
        #endregion

        #region Constructor

        public Contract()
        {
        }

        public Contract(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }
        #endregion

        #region Properties

        /// <summary>
        /// The data layer is created on first use and reused for the life of this object, so every
        /// call shares one ContractDal bound to the request information.
        /// </summary>
        internal ContractDal ContractDal
        {
            get
            {
                // Checked on every access, so a Contract built with the parameterless constructor
                // fails here instead of creating a data layer with no request context.
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }
                if (ContractDalInstance == null)
                {
                    this.ContractDalInstance = new ContractDal(this.RequestInformation);
                }
                return ContractDalInstance;
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Method that adds an contract.
        /// </summary>
        public void Add(ContractData contractData)
        {
            // No validation check is made here, unlike Coupon.Add; once the caller passes the
            // commerce-admin check the data is handed straight to the data layer.
            this.CheckUserPermission();
            this.ContractDal.AddContract(contractData);
        }

        /// <summary>
        /// Method that updates an contract.
        /// </summary>
        public void Update(ContractData contractData)
        {
            this.CheckUserPermission();
            this.ContractDal.UpdateContract(contractData);
        }

        /// <summary>
        /// Method that Deletes an contract.
        /// </summary>
        public void Delete(long contractId)
        {
            this.CheckUserPermission();
            this.ContractDal.DeleteContract(contractId);
        }

        /// <summary>
        /// Gets an item containing the specified Id
        /// </summary>
        /// <param name="contractId">Unique contract Identifier</param>
        /// <returns>Specified contract Data</returns>
        public ContractData GetItem(long contractId)
        {
            // Looks the contract up through the list query with an Id filter, so it returns the
            // first match or null when no contract has that Id.
            Criteria<ContractProperty> criteria = new Criteria<ContractProperty>();
            criteria.AddFilter(ContractProperty.Id, CriteriaFilterOperator.EqualTo, contractId);
            List<ContractData> contracts = GetList(criteria);
            return (contracts.Count > 0) ? contracts[0] : null;
        }

        /// <summary>
        /// Method returning contract items based on the criteria provided
        /// </summary>
        /// <param name="criteria">Criteria to filter the query.</param>
        public List<ContractData> GetList(Criteria<ContractProperty> criteria)
        {
            // Passes the criteria straight to the data layer; filtering and paging are whatever
            // the criteria carry.
            return this.ContractDal.GetContractList(criteria);
        }

        #endregion
    }
}
