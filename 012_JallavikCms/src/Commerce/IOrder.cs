using System;
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents an order taken by a customer for one or more items
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(OrderData))]
    [ServiceKnownType(typeof(OrderPaymentData))]
    [ServiceKnownType(typeof(Criteria<OrderProperty>))]
    [ServiceKnownType(typeof(Criteria<OrderPaymentProperty>))]
    [ServiceKnownType(typeof(OrderCriteria))]
    [ServiceKnownType(typeof(OrderPaymentCriteria))]
    [ServiceKnownType(typeof(EkEnumeration.OrderStatus))]
    [ServiceKnownType(typeof(PaymentMethod))]
    [ServiceKnownType(typeof(CreditCardPayment))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IOrder : ICmsObject
    {
        /// <summary>
        /// Converts a basket to an order
        /// </summary>
        /// <param name="basketId"></param>
        /// <param name="shippingAddressId"></param>
        /// <param name="shippingMethodId"></param>
        /// <param name="orderPayment"></param>
        /// <param name="specialInstructions"></param>
        /// <returns>
        /// OrderData
        /// Throws an exception if there is an error or failure to submit the order
        /// </returns>
        [OperationContract(Action = "PlaceOrder")]
        OrderData PlaceOrder(long basketId,
                             long customerId,
                             long billingAddressId,
                             long shippingAddressId,
                             long shippingMethodId,
                             PaymentMethod orderPayment,
                             string specialInstructions,
                             string httpHost);

        /// <summary>
        /// Updates an existing order
        /// </summary>
        [OperationContract(Action = "Update")]
        OrderData Update(OrderData orderData);

        /// <summary>
        /// Removes an existing order
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long orderId);

        /// <summary>
        /// Marks all inventory items in the order as fulfilled
        /// </summary>
        /// <remarks>
        /// Also placing the order in an inventory allocation state,
        /// denoting that the quantity in the order should not be subtracted
        /// from the warehouse inventory until the order is shipped.
        /// </remarks>
        [OperationContract(Action = "Capture")]
        void Capture(long orderId);

        /// <summary>
        /// Marks single payment line in the order as fulfilled
        /// </summary>
        [OperationContract(Action = "CapturewithPaymentId", Name = "CapturewithPaymentId")]
        void Capture(long orderId, long paymentId);

        /// <summary>
        /// Returns an order object
        /// </summary>
        /// <returns></returns>
        [OperationContract(Action = "GetItem")]
        OrderData GetItem(long orderId);

        /// <summary>
        /// Gets a filtered list of orders
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<OrderData> GetList(OrderCriteria criteria);

        /// <summary>
        /// Sets the shippers tracking number
        /// </summary>
        [OperationContract(Action = "SetTrackingNumber")]
        void SetTrackingNumber(long orderId, string trackingNumber, bool markAsShipped);

        /// <summary>
        /// Marks an order for review by Fraud detection services
        /// </summary>
        [OperationContract(Action = "SetFraud")]
        void SetFraud(long orderId);

        /// <summary>
        /// Sets the order to status Hold
        /// </summary>
        [OperationContract(Action = "SetHold")]
        void SetHold(long orderId);

        /// <summary>
        /// The current order workflow status
        /// </summary>
        [OperationContract(Action = "SetStatus")]
        void SetStatus(long orderId, EkEnumeration.OrderStatus status);

        /// <summary>
        /// Gets the current workflow status
        /// </summary>
        [OperationContract(Action = "GetStatus")]
        EkEnumeration.OrderStatus GetStatus(long orderId);

        /// <summary>
        /// Gets a filtered list of order payments
        /// </summary>
        [OperationContract(Action = "GetOrderPaymentList")]
        List<OrderPaymentData> GetOrderPaymentList(OrderPaymentCriteria criteria);

        /// <summary>
        /// Applies a coupon at the order level
        /// </summary>
        [OperationContract(Action = "ApplyCoupon")]
        void ApplyCoupon(long orderId, long couponId);
    } // End Public Interface

} // End Namespace
