/*
 * Declares a WCF service contract with six order-event operations (received, shipped, cancelled,
 * fraud, captured, completed), each receiving the affected OrderData, which is registered as a
 * known type so it serializes across the service boundary.
 */
using System.ServiceModel;

namespace Jallavik.Cms.Commerce
{
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(OrderData))]
    public interface IFulfillmentManager
    {
        /// <summary>
        /// This property has no OperationContract attribute, so it is not exposed as a service
        /// operation to WCF clients.
        /// </summary>
        OrderData orderData { get; set; }

        [OperationContract]
        void OnOrderReceived(OrderData orderData);

        [OperationContract]
        void OnOrderShipped(OrderData orderData);

        [OperationContract]
        void OnOrderCancelled(OrderData orderData);

        [OperationContract]
        void OnOrderFraud(OrderData orderData);

        [OperationContract]
        void OnOrderCaptured(OrderData orderData);

        [OperationContract]
        void OnOrderCompleted(OrderData orderData);
    } // End public interface

} // End Namespace
