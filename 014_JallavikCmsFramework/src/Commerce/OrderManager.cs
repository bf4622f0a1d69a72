using System;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Instrumentation;
using System.Data.SqlClient;
using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get Order related info
    /// </summary>
    public class OrderManager : CmsApi<OrderManager>
    {
        #region Private Members

        IOrder _orderService;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public OrderManager()
            : base()
        { }

        /// <summary>
        /// Creates an OrderManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public OrderManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of OrderService.
        /// </summary>
        protected IOrder OrderService
        {
            get
            {
                if (_orderService == null)
                {
                    _orderService = ObjectFactory.GetOrder(this.RequestInformation);
                }
                return _orderService;
            }
        }
        #endregion

        #region Manager Methods

        /// <summary>
        /// Places an order.
        /// </summary>
        /// <param name="basketId">Id of the basket.</param>
        /// <param name="customerId">Id of the customer.</param>
        /// <param name="billingAddressId">Id of the billing address.</param>
        /// <param name="shippingAddressId">Id of the shipping address.</param>
        /// <param name="shippingMethodId">Id of the shipping method.</param>
        /// <param name="orderPayment">Order payment details.</param>
        /// <returns>The placed order.</returns>
        public OrderData PlaceOrder(long basketId, long customerId, long billingAddressId, long shippingAddressId, long shippingMethodId, PaymentMethod orderPayment, string specialInstructions, string httpHost)
        {
            try
            {
                // The arguments are forwarded in the same order the service expects. Several are
                // long ids next to each other, so swapping two would still compile.
                return this.OrderService.PlaceOrder(basketId, customerId, billingAddressId, shippingAddressId, shippingMethodId, orderPayment, specialInstructions, httpHost);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates an order.
        /// </summary>
        /// <param name="orderData">Order to update.</param>
        /// <returns>The updated order.</returns>
        public OrderData Update(OrderData orderData)
        {
            try
            {
                return this.OrderService.Update(orderData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an order.
        /// </summary>
        /// <param name="orderId">Id of the order to delete.</param>
        public void Delete(long orderId)
        {
            try
            {
                this.OrderService.Delete(orderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Set's the order tracking number.
        /// </summary>
        /// <param name="orderId">Id of the order.</param>
        /// <param name="trackingNumber">Tracking number.</param>
        /// <param name="markAsShipped">Set to true to mark the order as shipped.</param>
        public void SetTrackingNumber(long orderId, string trackingNumber, bool markAsShipped)
        {
            try
            {
                // When markAsShipped is true, the service both sets the tracking number and marks
                // the order shipped in the same call.
                this.OrderService.SetTrackingNumber(orderId, trackingNumber, markAsShipped);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Captures an order.
        /// </summary>
        /// <param name="orderId">Id of the order to capture.</param>
        public void Capture(long orderId)
        {
            try
            {
                // Captures the whole order. Use the two-argument overload to capture a single
                // payment.
                this.OrderService.Capture(orderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Captures an order.
        /// </summary>
        /// <param name="orderId">Id of the order to capture.</param>
        /// <param name="paymentId">Id of the payment to capture</param>
        public void Capture(long orderId, long paymentId)
        {
            try
            {
                this.OrderService.Capture(orderId, paymentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Sets the fraud status on an order.
        /// </summary>
        /// <param name="orderId">Id of the order.</param>
        public void SetFraud(long orderId)
        {
            try
            {
                this.OrderService.SetFraud(orderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Sets the hold status on an order.
        /// </summary>
        /// <param name="orderId">Id of the order.</param>
        public void SetHold(long orderId)
        {
            try
            {
                this.OrderService.SetHold(orderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Sets an order's status
        /// </summary>
        /// <param name="orderId">Id of the order.</param>
        /// <param name="status">New Status.</param>
        public void SetStatus(long orderId, EkEnumeration.OrderStatus status)
        {
            try
            {
                this.OrderService.SetStatus(orderId, status);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Apply coupon on an order.
        /// </summary>
        /// <param name="orderId">Id of the order.</param>
        public void ApplyCoupon(long orderId, long couponId)
        {
            try
            {
                this.OrderService.ApplyCoupon(orderId, couponId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches an Item by Id.
        /// </summary>
        /// <param name="orderId">Order Id</param>
        /// <returns>Order object with data</returns>
        public OrderData GetItem(long orderId)
        {
            try
            {
                return this.OrderService.GetItem(orderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a list of Orders.
        /// </summary>
        /// <param name="criteria">Order Criteria</param>
        /// <returns>List of Orders</returns>
        public List<OrderData> GetList(OrderCriteria criteria)
        {
            try
            {
                return this.OrderService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches an Order's status
        /// </summary>
        /// <param name="orderId">Id of the order.</param>
        /// <returns>Order status</returns>
        public EkEnumeration.OrderStatus GetStatus(long orderId)
        {
            try
            {
                return this.OrderService.GetStatus(orderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


        /// <summary>
        /// Fetch a list of OrderPayments by Criteria
        /// </summary>
        /// <param name="criteria">criteria</param>
        /// <returns>List of OrderPayments</returns>
        public List<OrderPaymentData> GetOrderPaymentList(OrderPaymentCriteria criteria)
        {
            try
            {
                return this.OrderService.GetOrderPaymentList(criteria);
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
