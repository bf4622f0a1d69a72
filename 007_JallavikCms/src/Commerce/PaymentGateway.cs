using System.Collections.Generic;

namespace Jallavik.Cms.Commerce
{
    using Microsoft.Practices.EnterpriseLibrary.Validation;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce.Data;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Represents a payment gateway
    /// </summary>
    public class PaymentGateway : CommerceBaseObject, IPaymentGateway, IPaymentGatewayManager
    {
        private UtilDal _utilDalInstance = null;
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="PaymentGateway"/> class
        /// </summary>
        public PaymentGateway() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="PaymentGateway"/> class
        /// </summary>
        /// <param name="requestInformation">The <see cref="EkRequestInformation"/> object</param>
        public PaymentGateway(EkRequestInformation requestInformation) : base(requestInformation) { }
        #endregion

        private UtilDal UtilDataAccessLayer
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new System.InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (_utilDalInstance == null)
                {
                    _utilDalInstance = new UtilDal(RequestInformation);
                }

                return _utilDalInstance;
            }
            set
            {
                _utilDalInstance = value;
            }
        }

        #region Public Methods
        #region CRUD Operations

        /// <summary>
        /// Adds a <see cref="PaymentGatewayData"/> object to the database
        /// </summary>
        /// <param name="gatewayData">The <see cref="PaymentGatewayData"/> object to add</param>
        /// <returns>The newly-saved <see cref="PaymentGatewayData"/> object</returns>
        public PaymentGatewayData Add(PaymentGatewayData gatewayData)
        {
            // check rights for user
            this.CheckUserPermission();

            // Validate ParameterData
            ValidationResults results = gatewayData.Validate();
            if (!results.IsValid)
            {
                EkException.ThrowException(new CmsException(EkFunctions.GetAllValidationMessages(results), results));
            }

            if (gatewayData.IsDefault)
            {
                Log.WriteMessage("Added a new default gateway.", new string[] { "CommerceRightsAccess" }, GetLogProperties());
            }

            return UtilDataAccessLayer.AddGateway(gatewayData);
        }

        /// <summary>
        /// Updates a <see cref="PaymentGatewayData"/> object in the database
        /// </summary>
        /// <param name="gatewayData">The <see cref="PaymentGatewayData"/> object to update</param>
        /// <returns>The newly-updated <see cref="PaymentGatewayData"/> object</returns>
        public PaymentGatewayData Update(PaymentGatewayData gatewayData)
        {
            if (gatewayData.Id > 0)
            {
                // check rights for user
                this.CheckUserPermission();

                // Validate ParameterData
                ValidationResults results = gatewayData.Validate();
                if (!results.IsValid)
                {
                    EkException.ThrowException(new CmsException(EkFunctions.GetAllValidationMessages(results), results));
                }

                if (gatewayData.IsDefault)
                {
                    Log.WriteMessage("Updating default gateway.", new string[] { "CommerceRightsAccess" }, GetLogProperties());
                }

                return UtilDataAccessLayer.UpdateGateway(gatewayData);
            }
            else
            {
                return this.Add(gatewayData); // No ID, so this is really an add
            }
        }

        /// <summary>
        /// Deletes a <see cref="PaymentGatewayData"/> by ID
        /// </summary>
        /// <param name="gatewayId">The <see cref="PaymentGatewayData"/> ID</param>
        public void Delete(long gatewayId)
        {
            // check rights for user
            this.CheckUserPermission();

            // can't delete a default gateway
            if (GetItem(gatewayId).IsDefault)
            {
                throw new System.Exception(Errors.Gateway_CannotDeleteDefault);
            }

            UtilDataAccessLayer.DeleteGateway(gatewayId);
        }

        /// <summary>
        /// Marks a gateway as the default
        /// </summary>
        /// <param name="gatewayId">The ID of the <see cref="PaymentGatewayData"/> to mark</param>
        public void MarkAsDefault(long gatewayId)
        {
            PaymentGatewayData data = this.GetItem(gatewayId);
            data.IsDefault = true;
            this.Update(data);
        }

        #endregion

        /// <summary>
        /// Gets a collection of <see cref="PaymentGatewayData"/> objects
        /// </summary>
        /// <returns>A collection of <see cref="PaymentGatewayData"/> objects</returns>
        public List<PaymentGatewayData> GetList()
        {
            return this.GetList(new Criteria<PaymentGatewayProperty>());
        }

        /// <summary>
        /// Gets a collection of <see cref="PaymentGatewayData"/> objects based on criteria
        /// </summary>
        /// <param name="criteria">The criteria to use.</param>
        /// <returns>A collection of <see cref="PaymentGatewayData"/> objects</returns>
        public List<PaymentGatewayData> GetList(Criteria<PaymentGatewayProperty> criteria)
        {
            return UtilDataAccessLayer.GetGatewayList(criteria);
        }

        /// <summary>
        /// Gets the default gateway used by the payment gateway provider
        /// </summary>
        /// <returns>The default <see cref="PaymentGatewayData"/></returns>
        public PaymentGatewayData GetDefaultGateway()
        {
            Criteria<PaymentGatewayProperty> criteria = new Criteria<PaymentGatewayProperty>();
            criteria.AddFilter(PaymentGatewayProperty.IsDefault, CriteriaFilterOperator.EqualTo, true);

            List<PaymentGatewayData> gateways = this.GetList(criteria);
            if (gateways.Count > 0)
            {
                return gateways[0];
            }

            return null;
        }

        /// <summary>
        /// Gets a PaymentGateway by ID
        /// </summary>
        /// <param name="gatewayId">The <see cref="PaymentGatewayData"/> ID</param>
        /// <returns>A <see cref="PaymentGatewayData"/> object</returns>
        public PaymentGatewayData GetItem(long gatewayId)
        {
            Criteria<PaymentGatewayProperty> criteria = new Criteria<PaymentGatewayProperty>();
            criteria.AddFilter(PaymentGatewayProperty.Id, CriteriaFilterOperator.EqualTo, gatewayId);

            List<PaymentGatewayData> gateways = this.GetList(criteria);
            if (gateways.Count > 0)
            {
                return gateways[0];
            }

            return null;
        }

        #region IPaymentGatewayManager

        /// <summary>
        /// Gets collection of <see cref="PaymentGatewayData"/> objects based on criteria
        /// </summary>
        /// <param name="criteria">The criteria to use.</param>
        /// <returns>A collection of <see cref="PaymentGatewayData"/> objects</returns>
        public List<PaymentGatewayData> GetList(PaymentGatewayCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                Criteria<PaymentGatewayProperty> c = criteria;
                return this.GetList(c);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Sets the default gateway used by the payment gateway provider
        /// </summary>
        /// <param name="gatewayId">The ID of the <see cref="PaymentGatewayData"/> to set</param>
        public void SetDefault(long gatewayId)
        {
            Log.WriteStartMethod();
            try
            {
                this.MarkAsDefault(gatewayId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the default gateway used by the payment gateway provider
        /// </summary>
        /// <returns>The default <see cref="PaymentGatewayData"/></returns>
        public PaymentGatewayData GetDefault()
        {
            Log.WriteStartMethod();
            try
            {
                return this.GetDefaultGateway();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #endregion
    }
}
