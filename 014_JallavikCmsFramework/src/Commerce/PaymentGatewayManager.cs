using System;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Instrumentation;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get PaymentGateway related info
    /// </summary>
    public class PaymentGatewayManager : CmsApi<PaymentGatewayManager>
    {
        #region Private Members

        IPaymentGatewayManager _paymentGatewayService;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public PaymentGatewayManager()
            : base()
        { }

        /// <summary>
        /// Creates an PaymentGatewayManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public PaymentGatewayManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of PaymentGatewayService.
        /// </summary>
        protected IPaymentGatewayManager PaymentGatewayService
        {
            get
            {
                if (_paymentGatewayService == null)
                {
                    _paymentGatewayService = ObjectFactory.GetPaymentGatewayManager(this.RequestInformation);
                }
                return _paymentGatewayService;
            }
        }
        #endregion

        #region Manager Methods

        /// <summary>
        /// Adds a Payment Gateway.
        /// </summary>
        /// <param name="gatewayData">Payment Gateway to be added.</param>
        /// <returns>The added Payment Gateway.</returns>
        public PaymentGatewayData Add(PaymentGatewayData gatewayData)
        {
            try
            {
                return this.PaymentGatewayService.Add(gatewayData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a Payment Gateway.
        /// </summary>
        /// <param name="gatewayData">Payment Gateway to be updated.</param>
        /// <returns>The updated Payment Gateway.</returns>
        public PaymentGatewayData Update(PaymentGatewayData gatewayData)
        {
            try
            {
                return PaymentGatewayService.Update(gatewayData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a Payment Gateway.
        /// </summary>
        /// <param name="gatewayId">Id of the gateway to be deleted.</param>
        public void Delete(long gatewayId)
        {
            try
            {
                PaymentGatewayService.Delete(gatewayId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Sets the default Payment Gateway.
        /// </summary>
        /// <param name="gatewayId">Id of the Payment Gateway.</param>
        public void SetDefault(long gatewayId)
        {
            try
            {
                // The default is changed by the service; this manager keeps no local record of
                // which gateway is the default.
                PaymentGatewayService.SetDefault(gatewayId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches the default Payment Gateway.
        /// </summary>
        public PaymentGatewayData GetDefault()
        {
            try
            {
                // Any case with no default gateway set is decided by the service and passed
                // through unchanged.
                return PaymentGatewayService.GetDefault();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a Payment Gateway.
        /// </summary>
        /// <param name="gatewayId">Id of the gateway.</param>
        /// <returns>Payment Gateway.</returns>
        public PaymentGatewayData GetItem(long gatewayId)
        {
            try
            {
                return PaymentGatewayService.GetItem(gatewayId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a list of Payment Gateways.
        /// </summary>
        /// <param name="criteria">Payment Gateway criteria.</param>
        /// <returns>List of Payment Gateways.</returns>
        public List<PaymentGatewayData> GetList(PaymentGatewayCriteria criteria)
        {
            try
            {
                return PaymentGatewayService.GetList(criteria);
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
