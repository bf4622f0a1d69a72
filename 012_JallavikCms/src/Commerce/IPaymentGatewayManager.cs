using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Business class representing the ability to perform CRUD operations on the Commerce_payment_gateway table.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(PaymentGatewayData))]
    [ServiceKnownType(typeof(PaymentGatewayCriteria))]
    [ServiceKnownType(typeof(Criteria<PaymentGatewayProperty>))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IPaymentGatewayManager : ICmsObject
    {
        /// <summary>
        /// Inserts a new paymentgateway
        /// </summary>
        /// <example>
        /// Caution : When calling this business method from a WCF service operation, you must use only the predefined <see cref="System.Type">.NET Framework System.Types</see> or <see cref="Jallavik.Cms.Common">Jallavik.Cms.Common</see> library
        /// </example>
        [OperationContract(Action = "Add")]
        PaymentGatewayData Add(PaymentGatewayData gatewayData);

        /// <summary>
        /// Updates a current paymentgateway
        /// </summary>
        [OperationContract(Action = "Update")]
        PaymentGatewayData Update(PaymentGatewayData gatewayData);

        /// <summary>
        /// Removes a paymentgateway
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long gatewayId);

        /// <summary>
        /// Gets a paymentgateway
        /// </summary>
        [OperationContract(Action = "GetItem")]
        PaymentGatewayData GetItem(long gatewayId);

        /// <summary>
        /// Returns the default payment gateway row
        /// </summary>
        /// <returns></returns>
        [OperationContract(Action = "GetDefault")]
        PaymentGatewayData GetDefault();

        /// <summary>
        /// Gets all paymentgateways
        /// </summary>
        [OperationContract(Action = "GetList", Name = "GetList")]
        List<PaymentGatewayData> GetList(PaymentGatewayCriteria criteria);

        /// <summary>
        /// Sets a payment gateway as the default
        /// </summary>
        [OperationContract(Action = "SetDefault")]
        void SetDefault(long gatewayId);

    } // End Public Interface

} // End Namespace
