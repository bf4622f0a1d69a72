namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents an order service client.
    /// </summary>
    public class OrderManagerServiceClient : ServiceClient<IOrder>, IOrder, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OrderManagerServiceClient"/> class.
        /// </summary>
        [InjectionConstructor]
        public OrderManagerServiceClient()
            : base("Commerce/OrderManagerService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OrderManagerServiceClient"/> class.
        /// </summary>
        /// <param name="authenticationToken">Authentication token issued by provider</param>
        public OrderManagerServiceClient(string authenticationToken)
            : base("Commerce/OrderManagerService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function places an order.
        /// </summary>
        /// <param name="basketId">Basket ID to use when generating the order</param>
        /// <param name="customerId">Customer placing the order</param>
        /// <param name="billingAddressId">Billing address ID to use</param>
        /// <param name="shippingAddressId">Shipping address ID to use</param>
        /// <param name="shippingMethodId">The ID of the shipping method selected.</param>
        /// <param name="orderPayment">Payment information for order</param>
        /// <param name="specialInstructions">Any custom requests the customer has included</param>
        /// <param name="httpHost">The base url.</param>
        /// <returns>Returns OrderData object representing the new order</returns>
        public OrderData PlaceOrder(long basketId, long customerId, long billingAddressId, long shippingAddressId, long shippingMethodId, PaymentMethod orderPayment, string specialInstructions, string httpHost)
        {
            try
            {
                // All eight arguments are forwarded positionally; four of them are long IDs, so a
                // wrong order still compiles and sends the wrong IDs.
                return this.ServiceInstance.PlaceOrder(basketId, customerId, billingAddressId, shippingAddressId, shippingMethodId, orderPayment, specialInstructions, httpHost);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates an order.
        /// </summary>
        /// <param name="orderData">OrderData object representing the order to update</param>
        /// <returns>Returns OrderData object representing the updated order</returns>
        public OrderData Update(OrderData orderData)
        {
            try
            {
                // The updated order is captured before the finally block closes the connection.
                return this.ServiceInstance.Update(orderData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes an existing order.
        /// </summary>
        /// <param name="orderId">ID of the order to delete</param>
        public void Delete(long orderId)
        {
            try
            {
                this.ServiceInstance.Delete(orderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function sets a tracking number for an order.
        /// </summary>
        /// <param name="orderId">ID of the order</param>
        /// <param name="trackingNumber">Tracking number to set</param>
        /// <param name="markAsShipped">Flag indicating that the order has been shipped</param>
        public void SetTrackingNumber(long orderId, string trackingNumber, bool markAsShipped)
        {
            try
            {
                // The markAsShipped flag goes with the tracking number in the same call, so both
                // are set together.
                this.ServiceInstance.SetTrackingNumber(orderId, trackingNumber, markAsShipped);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function captures inventory for an order after payment has been verified and order has been finalized.
        /// </summary>
        /// <param name="orderId">ID of the order to process inventory for</param>
        public void Capture(long orderId)
        {
            try
            {
                // This overload takes only the order; the next one adds a payment ID and calls a
                // different remote overload.
                this.ServiceInstance.Capture(orderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The capture.
        /// </summary>
        /// <param name="orderId">The orders unique identifier.</param>
        /// <param name="paymentId">The order payments unique identifier.</param>
        public void Capture(long orderId, long paymentId)
        {
            try
            {
                // The order ID comes first and the payment ID second; both are long, so swapping
                // them would still compile.
                this.ServiceInstance.Capture(orderId, paymentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function sets an order as a possible fraudulent charge.
        /// </summary>
        /// <param name="orderId">ID of the order to set as fraud</param>
        public void SetFraud(long orderId)
        {
            try
            {
                // Fraud, hold and SetStatus are separate remote calls; this client enforces no
                // order or transition between statuses.
                this.ServiceInstance.SetFraud(orderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function sets an order as hold pending payment authorization.
        /// </summary>
        /// <param name="orderId">ID of the order to toggle holding for</param>
        public void SetHold(long orderId)
        {
            try
            {
                this.ServiceInstance.SetHold(orderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The set status.
        /// </summary>
        /// <param name="orderId">The order id.</param>
        /// <param name="status">The status.</param>
        public void SetStatus(long orderId, EkEnumeration.OrderStatus status)
        {
            try
            {
                // The status value is forwarded as it is; any check on whether the change is
                // allowed is made remotely.
                this.ServiceInstance.SetStatus(orderId, status);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function applies a coupon.
        /// </summary>
        /// <param name="orderId">Existing order to apply coupon to</param>
        /// <param name="couponId">Coupon to apply</param>
        public void ApplyCoupon(long orderId, long couponId)
        {
            try
            {
                this.ServiceInstance.ApplyCoupon(orderId, couponId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves an existing order.
        /// </summary>
        /// <param name="orderId">ID of the order to retrieve</param>
        /// <returns>Returns the selected order</returns>
        public OrderData GetItem(long orderId)
        {
            try
            {
                return this.ServiceInstance.GetItem(orderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of orders filtered by criteria.
        /// </summary>
        /// <param name="criteria">Criteria for filtering</param>
        /// <returns>Returns list of orders</returns>
        public List<OrderData> GetList(OrderCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves an existing order status.
        /// </summary>
        /// <param name="orderId">ID of the order to retrieve status for</param>
        /// <returns>Returns current status of order</returns>
        public EkEnumeration.OrderStatus GetStatus(long orderId)
        {
            try
            {
                // The status is read in its own call, so it can change straight afterwards through
                // SetStatus, SetHold or SetFraud.
                return this.ServiceInstance.GetStatus(orderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of order payments filtered by criteria.
        /// </summary>
        /// <param name="criteria">Criteria for filtering</param>
        /// <returns>Returns list of order payments</returns>
        public List<OrderPaymentData> GetOrderPaymentList(OrderPaymentCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetOrderPaymentList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so ICmsObject callers
        /// and the base class share one value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
    }
}
