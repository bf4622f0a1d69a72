namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of payment gateway properties.
    /// </summary>
    public class PaymentGatewayServiceClient : ServiceClient<IPaymentGatewayManager>, IPaymentGatewayManager
    {
        /// <summary>
        /// Initializes a new instance of the PaymentGatewayService service, which in turn initializes the PaymentGatewayServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public PaymentGatewayServiceClient() : base("Commerce/PaymentGatewayService.svc") { }

        /// <summary>
        /// Initializes a new instance of the PaymentGatewayService service, which in turn initializes the PaymentGatewayServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public PaymentGatewayServiceClient(string authenticationToken) : base("Commerce/PaymentGatewayService.svc", authenticationToken) { }

        /// <summary>
        /// Add payment gateway.
        /// </summary>
        /// <param name="gatewayData">Payment gateway data.</param>
        /// <returns>PaymentGatewayData object.</returns>
        public PaymentGatewayData Add(PaymentGatewayData gatewayData)
        {
            // Add, Update and Delete each use their own connection, so a sequence of them is not
            // one transaction on this side.
            try
            {
                return ServiceInstance.Add(gatewayData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update payment gateway.
        /// </summary>
        /// <param name="gatewayData">Payment gateway data.</param>
        /// <returns>PaymentGatewayData object.</returns>
        public PaymentGatewayData Update(PaymentGatewayData gatewayData)
        {
            try
            {
                return ServiceInstance.Update(gatewayData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete the specific payment gateway.
        /// You cannot delete the default payment gateway.
        /// </summary>
        /// <param name="gatewayId">Gateway Id.</param>
        public void Delete(long gatewayId)
        {
            try
            {
                // Any rule about which gateway may be deleted is enforced by the service; a
                // refusal comes back as an exception after the channel is closed.
                ServiceInstance.Delete(gatewayId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Set the default payment gateway.
        /// </summary>
        /// <param name="gatewayId">Gateway Id.</param>
        public void SetDefault(long gatewayId)
        {
            try
            {
                // SetDefault and a later GetDefault are two separate connections, so another
                // client may change the default between them.
                ServiceInstance.SetDefault(gatewayId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a default payment gateway.
        /// </summary>
        /// <returns>PaymentGatewayData object.</returns>
        public PaymentGatewayData GetDefault()
        {
            try
            {
                return ServiceInstance.GetDefault();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a specific payment gateway.
        /// </summary>
        /// <param name="gatewayId">Gateway Id.</param>
        /// <returns>PaymentGatewayData object.</returns>
        public PaymentGatewayData GetItem(long gatewayId)
        {
            try
            {
                return ServiceInstance.GetItem(gatewayId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of the payment gateways.
        /// </summary>
        /// <param name="criteria">PaymentGatewayCriteria object.</param>
        /// <returns>List of PaymentGatewayData objects.</returns>
        public List<PaymentGatewayData> GetList(PaymentGatewayCriteria criteria)
        {
            try
            {
                return ServiceInstance.GetList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the shared base request information, which carries the
            // authentication token set by the token constructor.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
