using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce.Reporting;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents an order taken by a customer for one or more items
    /// </summary>
    public interface IOrderManager : ICmsObject
    {
        /// <summary>
        /// Returns an order object
        /// </summary>
        /// <returns></returns>
        OrderData GetItem(long id);

        /// <summary>
        /// Returns an order object
        /// </summary>
        /// <returns></returns>
        OrderData GetItem(long id, string email);

        /// <summary>
        /// Gets a filtered list of orders
        /// </summary>
        List<OrderData> GetList(Criteria<OrderProperty> criteria);

        /// <summary>
        /// Gets a filtered list of orders using a pagingInfo object
        /// Use the pagingInfo object to retrieve the total number of orders
        /// ** This overload does not take any recurring orders
        /// </summary>
        List<OrderData> GetCustomerOrderList(long customerId, PagingInfo pagingInfo);

        /// <summary>
        /// Checks if a Product ID is present in or part of an Order
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<OrderData> GetProductOrderList(long productId, Criteria<OrderProperty> criteria);

        /// <summary>
        /// Sets the shippers tracking number.
        /// </summary>
        void SetTrackingNumber(long orderId, string trackingNumber, bool markAsShipped);

        /// <summary>
        /// Determines whether there are sufficient items in stock to fulfill this order
        /// </summary>
        bool ItemsInStock(long orderId);

        /// <summary>
        /// Marks all inventory items in the order as fulfilled and place the order
        /// in an inventory allocation state, denoting that the quantity in the 
        /// order should not be subtracted from the warehouse inventory until the
        /// order is shipped.
        /// </summary>
        void Capture(long orderId);

        /// <summary>
        /// Marks all inventory items in the order as fulfilled and place the order
        /// in an inventory allocation state, denoting that the quantity in the 
        /// order should not be subtracted from the warehouse inventory until the
        /// order is shipped.
        /// </summary>
        void Capture(long orderId, long paymentId);

        /// <summary>
        /// Reverts an order by marking the inventory items in the order as 
        /// unfulfilled and placing the order in error.
        /// </summary>
        void Void(long orderId);

        /// <summary>
        /// Reverts an order by marking the inventory items in the order as 
        /// unfulfilled and placing the order in error.
        /// </summary>
        void Void(long orderId, long paymentId);

        /// <summary>
        /// Marks an order as completed
        /// </summary>
        /// <param name="orderId"></param>
        void MarkPaymentAsSettled(long orderId);

        /// <summary>
        /// Marks the payment as completed
        /// </summary>
        /// <param name="paymentId"></param>
        void MarkPaymentAsSettled(long orderId, long paymentId);

        /// <summary>
        /// Marks an order for review by Fraud detection services
        /// - Triggers OnOrderFraud method in the IFulfillmentManager
        /// </summary>
        void MarkAsFraud(long orderId);

        /// <summary>
        /// Sets the order to status Hold
        /// </summary>
        void SetOrderToHold(long orderId);

        /// <summary>
        ///  Triggers the publishing of the content to the staging server.
        ///  
        ///  Call this method when you have code which changes the status of an order, 
        ///  but the order wasn't constructed by the IOrderManager, and then call the 
        ///  PublishOrder() method.
        ///  
        ///  Best example of this is when the order is constucted by an ecommerce gateway.
        /// </summary>
        void SetOrderStatus(long orderId, EkEnumeration.OrderStatus status);

        /// <summary>
        ///  Triggers the publishing of the content to the staging server.
        ///  
        ///  Call this method when you have code which changes the status of an order, 
        ///  but the order wasn't constructed by the IOrderManager, and then call the 
        ///  PublishOrder() method.
        ///  
        ///  Best example of this is when the order is constucted by an ecommerce gateway.
        /// </summary>
        void SetOrderStatus(long orderId, EkEnumeration.OrderStatus status,
            bool suppressWorkflowEvent);

        /// <summary>
        /// Converts a basket to an order
        /// </summary>
        /// <param name="orderBasketId"></param>
        /// <param name="shippingAddress"></param>
        /// <param name="shippingOption"></param>
        /// <param name="orderPayment"></param>
        /// <param name="specialInstructions"></param>
        /// <returns>
        /// OrderConfirmationCode
        /// Throws an exception if there is an error or failure to submit the order
        /// </returns>
        OrderData PlaceOrder(long basketId, long customerId, long billingAddressId, long shippingAddressId, long shippingMethodId, PaymentMethod orderPayment, string specialInstructions, string httpHost);

        /// <summary>
        /// Reduced the available inventory items by decrementing the quantity of sall items in an order.
        /// </summary>
        /// <param name="orderId"></param>
        void ProcessOrderInventory(long orderId);

        /// <summary>
        /// Increases the available inventory items by incrementing the quantity of sall items in an order.
        /// </summary>
        /// <param name="orderId"></param>
        void RollbackOrderInventory(long orderId);

        /// <summary>
        /// Links an order to a workflow instance, so that later workflow events can be routed to
        /// that order.
        /// </summary>
        void SetOrderWorkflowId(long orderId, Guid workflowId);

        /// <summary>
        /// Return a report based on the criteria provided.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        OrderReportData GetReport(Criteria<OrderProperty> criteria);

        /// <summary>
        /// Return a report based on the criteria provided, with the specified number of top products.
        /// </summary>
        /// <param name="criteria"></param>
        /// <param name="topProducts"></param>
        /// <returns></returns>
        OrderReportData GetReport(Criteria<OrderProperty> criteria, int topProducts, EkEnumeration.TopProductsSortType sortBy);

        /// <summary>
        /// Gets the current status of an order
        /// </summary>
        /// <param name="orderId"></param>
        /// <returns></returns>
        EkEnumeration.OrderStatus GetOrderStatus(long orderId);

        /// <summary>
        /// UpdateOrder
        /// Updating the existing order, for now only updating the status and stage of order.
        /// </summary>
        /// <param name="Order">Order</param>
        /// <returns></returns>
        OrderData UpdateOrder(OrderData order);

        /// <summary>
        /// Gets a stored email message for an order by its message id.
        /// </summary>
        EmailMessageData GetOrderMessage(long messageId, long orderId);

        /// <summary>
        /// Gets the order's email message by message type, not by id.
        /// </summary>
        EmailMessageData GetOrderMessage(Jallavik.Cms.Common.EkEnumeration.EmailMessageTypes messageType
            , long orderId);

        /// <summary>
        /// Gets a single order payment by its payment id.
        /// </summary>
        OrderPaymentData GetOrderPayment(long paymentId);

        /// <summary>
        /// Gets a filtered list of order payments.
        /// </summary>
        List<OrderPaymentData> GetOrderPaymentList(Criteria<OrderPaymentProperty> criteria);

        /// <summary>
        /// Checks that the basket's items can be supplied from inventory; problems come back as
        /// validation results, not as exceptions.
        /// </summary>
        Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults ValidateOrderInventory(BasketData basket);

        /// <summary>
        /// Raises a workflow event for the order; SetOrderStatus can suppress this through its
        /// suppressWorkflowEvent flag.
        /// </summary>
        void RaiseWorkflowEvent(long orderId, Jallavik.Cms.Common.EkEnumeration.OrderWorkflowEvent orderEvent);

        /// <summary>
        /// Sets the free-text notes stored with the order.
        /// </summary>
        void SetNotes(long orderId, string orderNotes);

        /// <summary>
        /// Removes an order.
        /// </summary>
        void DeleteOrder(long orderId);

        /// <summary>
        /// Finds an order by a gateway transaction id. The id is only unique within one gateway, so
        /// the gateway name has to be given with it.
        /// </summary>
        OrderData GetItemByTransactionId(string transactionId, string paymentGateway);

        /// <summary>
        /// Finds an order by its recurring transaction id within the given gateway.
        /// </summary>
        OrderData GetItemByRecurringTransactionId(string recurringTransactionId, string paymentGateway);

        /// <summary>
        /// Records a recurring payment for the order matched by recurringTransactionId within that
        /// gateway, using transactionId as the payment's own id.
        /// </summary>
        void ProcessRecurringPayment(string recurringTransactionId, string transactionId, string paymentGateway);
    } // End Public Interface

} // End Namespace
