using System;
using System.Collections.Generic;
using System.Text;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Content;
using Jallavik.Cms.Commerce.Exceptions;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Commerce.Subscriptions;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Commerce.Shipment.Provider;
using System.Linq;
using System.Data.Common;
using Jallavik.Cms.Commerce.Reporting;

namespace Jallavik.Cms.Commerce
{
	public class OrderManager : CommerceBaseObject, IOrderManager, IOrder
	{
		#region Attributes

		private Jallavik.Cms.Commerce.Data.FulfillmentDal _fulfillmentDalInstance = null;
		private Jallavik.Cms.Commerce.Coupon _couponInstance = null;
		#endregion
		#region Constructors

		public OrderManager() { }
		public OrderManager(Common.EkRequestInformation requestInformation)
			: base(requestInformation)
		{
		}

		#endregion

		#region Properties

		internal Jallavik.Cms.Commerce.Data.FulfillmentDal FulfillmentDal
		{
			get
			{
				if (RequestInformation == null)
					throw new InvalidOperationException(Errors.Common_RequestInfoNull);

				if (_fulfillmentDalInstance == null)
					_fulfillmentDalInstance = new Jallavik.Cms.Commerce.Data.FulfillmentDal(RequestInformation);
				return _fulfillmentDalInstance;
			}
		}

		internal Jallavik.Cms.Commerce.Coupon CouponInstance
		{
			get
			{
				if (RequestInformation == null)
					throw new InvalidOperationException(Errors.Common_RequestInfoNull);

				if (_couponInstance == null)
					_couponInstance = new Jallavik.Cms.Commerce.Coupon(RequestInformation);
				return _couponInstance;
			}
		}

		FulfillmentManager fulfillmentmanager = new FulfillmentManager();

		protected System.Collections.Generic.List<OrderStrategy> StrategyList
		{
			get
			{
				return Jallavik.Cms.ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.Commerce.OrderStrategy>("Order");
			}
		}

		#endregion

		#region Public Methods

		#region Retrieval

		/// <summary>
		/// Gets order by ID
		/// </summary>
		/// <param name="id">Order ID</param>
		/// <returns>Order</returns>
		public OrderData GetItem(long id)
		{
			return FulfillmentDal.GetOrder(id);
		}
		public OrderData GetItem(long id, string email)
		{
			OrderData ret = FulfillmentDal.GetOrder(id);
			if (ret != null && ret.Customer.EmailAddress == email)
			{
				return ret;
			}
			return null;
		}

		/// <summary>
		/// Returns an order based on the provided transaction id.
		/// </summary>
		/// <param name="transactionId"></param>
		/// <param name="paymentGateway">Payment provider gateway name</param>
		/// <returns>Order</returns>
		public OrderData GetItemByTransactionId(string transactionId, string paymentGateway)
		{
			return FulfillmentDal.GetOrderByTransactionId(transactionId, "", paymentGateway);
		}

		/// <summary>
		/// Returns an order based on the provided recurring transaction id.
		/// </summary>
		/// <param name="recurringTransactionId"></param>
		/// <param name="paymentGateway">Payment provider gateway name</param>
		/// <returns>Order</returns>
		public OrderData GetItemByRecurringTransactionId(string recurringTransactionId, string paymentGateway)
		{
			return FulfillmentDal.GetOrderByTransactionId("", recurringTransactionId, paymentGateway);
		}

		/// <summary>
		/// Gets list of orders matching criteria
		/// </summary>
		/// <param name="criteria">Criteria specifying list of orders</param>
		/// <returns>List of orders matching criteria</returns>
		public List<OrderData> GetList(Criteria<OrderProperty> criteria)
		{
			return FulfillmentDal.GetOrderList(criteria);
		}

		/// <summary>
		/// Gets the list of orders for a customer
		/// </summary>
		/// <param name="customerId">The customer for which to retrieve orders</param>
		/// <param name="pagingInfo">The paging information for the returned results</param>
		/// <returns>The list of orders</returns>
		public List<OrderData> GetCustomerOrderList(long customerId, PagingInfo pagingInfo)
		{
			Criteria<OrderProperty> criteria = new Criteria<OrderProperty>(OrderProperty.SubmittedTime, EkEnumeration.OrderByDirection.Descending);
			criteria.AddFilter(OrderProperty.CustomerId, CriteriaFilterOperator.EqualTo, customerId);
			criteria.PagingInfo = pagingInfo;
			return this.GetList(criteria);
		}

		/// <summary>
		/// Gets the list of orders for a customer
		/// </summary>
		/// <param name="productId">The product for which to retrieve orders</param>
		/// <param name="criteria">The critera for the search.  Use to limit started and ended date.</param>
		/// <returns>The list of orders</returns>
		public List<OrderData> GetProductOrderList(long productId, Criteria<OrderProperty> criteria)
		{
			return FulfillmentDal.GetProductOrderList(productId, criteria);
		}

		/// <summary>
		/// Checks if all the items in an order are in stock/available.
		/// </summary>
		/// <param name="orderId"></param>
		/// <returns></returns>
		public bool ItemsInStock(long orderId)
		{
			IInventory inventoryManagerLocal = ObjectFactory.GetInventory();

			OrderData orderData = GetItem(orderId);

			foreach (OrderPartData partData in orderData.Parts)
			{
				foreach (OrderLineData lineData in partData.Lines)
				{
					if (inventoryManagerLocal.IsItemAvailable(lineData.ProductId, lineData.Quantity) == false)
					{
						return false;
					}
				}
			}

			return true;
		}

		public List<EntryData> GetOrderEntryList(long orderId)
		{
			OrderData orderData = GetItem(orderId);
			return GetOrderEntryList(orderData);
		}
		public List<OrderPartData> GetOrderPartList(long orderId)
		{
			return FulfillmentDal.GetOrderPartList(orderId);
		}
		private List<EntryData> GetOrderEntryList(OrderData order)
		{
			Criteria<EntryProperty> criteria = new Criteria<EntryProperty>();
			List<long> idList = new List<long>();
			foreach (OrderPartData partData in order.Parts)
			{
				foreach (OrderLineData lineData in partData.Lines)
				{
					idList.Add(lineData.ProductId);
				}
			}
			criteria.AddFilter(EntryProperty.Id, CriteriaFilterOperator.In, idList);
			return ObjectFactory.GetCatalogEntry().GetList(criteria);
		}

		/// <summary>
		/// Gets an order payment by its ID
		/// </summary>
		/// <param name="paymentId">Order payment ID</param>
		/// <returns>The order payment, or null if not found</returns>
		public OrderPaymentData GetOrderPayment(long paymentId)
		{
			Criteria<OrderPaymentProperty> criteria = new Criteria<OrderPaymentProperty>();
			List<OrderPaymentData> paymentList = new List<OrderPaymentData>();
			criteria.AddFilter(OrderPaymentProperty.Id, CriteriaFilterOperator.EqualTo, paymentId);
			paymentList = GetOrderPaymentList(criteria);
			if (paymentList.Count == 1)
			{
				return paymentList[0];
			}
			return null;
		}

		/// <summary>
		/// Gets the payments for an order
		/// </summary>
		/// <param name="orderId">Order ID</param>
		/// <returns>The list of order payments</returns>
		public List<OrderPaymentData> GetPaymentsForOrder(long orderId)
		{
			return FulfillmentDal.GetPaymentsForOrder(orderId);
		}

		/// <summary>
		/// Gets list of order payments matching criteria
		/// </summary>
		/// <param name="criteria">Criteria specifying list of order payments</param>
		/// <returns>List of order payments matching criteria</returns>
		public List<OrderPaymentData> GetOrderPaymentList(Criteria<OrderPaymentProperty> criteria)
		{
			return FulfillmentDal.GetOrderPaymentList(criteria);
		}

		#endregion

		#region Updates

		#region Fulfillment
		/// <summary>
		/// Set tracking number.  Optionally, will also mark as shipped.
		/// </summary>
		/// <param name="orderId">Order ID</param>
		/// <param name="trackingNumber">Tracking number to update</param>
		/// <param name="markAsShipped">Boolean to note whether this action should mark the order as shipped.</param>
		public void SetTrackingNumber(long orderId, string trackingNumber, bool markAsShipped)
		{
			if (RequestInformation.CommerceSettings.OrderProcessingDisabled)
			{
				throw new Exception("Order Processing is disabled");
			}

			OrderData orderData = GetItem(orderId);
			if (orderData != null && orderData.Parts.Count > 0)
			{
				orderData.Parts[0].TrackingNumber = trackingNumber;
				if (markAsShipped)
				{
					orderData.Parts[0].DateShipped = DateTime.UtcNow;
					SetOrderStatus(orderId, EkEnumeration.OrderStatus.Shipped);
				}
				FulfillmentDal.UpdateOrderPart(orderData.Parts[0]);
			}
		}
		#endregion
		/// <summary>
		/// Capture order payment
		/// </summary>
		/// <param name="orderId">Order ID</param>
		public void Capture(long orderId)
		{
			// if we don't pass a paymentId to the capture method, assume that
			// we want the FIRST one in the list of orderpayments for this order
			Capture(orderId, -1);

			return;
		}
		/// <summary>
		/// Captures an auth. for a specific payment id. Will use the first payment in the collection
		/// if a valid paymentId is not passed in
		/// </summary>
		/// <param name="orderId"></param>
		/// <param name="paymentId"></param>
		public void Capture(long orderId, long paymentId)
		{
			OrderData orderData = GetItem(orderId);
			List<OrderPaymentData> orderPayments = null;
			AddressData billingAddressData = null;

			billingAddressData = ObjectFactory.GetAddress(RequestInformation).GetItem(orderData.BillingAddressId);

			// create a payment using the gateway name from this record
			IPaymentManager paymentManager = ObjectFactory.GetPaymentManager();

			// this is the old behavior -- capture the one and only payment record for this order
			if (paymentId == -1)
			{
				// now that we have the payment information (including the gateway), let's Capture the payment.
				orderPayments = GetPaymentsForOrder(orderId);

				// we can only capture once per transaction id.
				if (orderPayments.Count > 0)
				{
					if (orderPayments[0].CapturedOn == System.DateTime.MinValue || orderPayments[0].CapturedOn == System.DateTime.MaxValue)
					{
						// hopefully this gateway supports capture
						paymentManager.SetProvider(orderPayments[0].Gateway);
						paymentManager.InTestMode = this.RequestInformation.CommerceSettings.TestMode;
						paymentManager.Authorization = new PaymentAuthorization();

						if (orderPayments[0].PaymentType.ToLower() == typeof(CheckPayment).ToString().ToLower())
						{
							paymentManager.PaymentMethod = new CheckPayment();
						}
						else
						{
							//other types like PayPal.GoogleCheckout don't need an instance of a method
							paymentManager.PaymentMethod = new PaymentMethod();
						}

						paymentManager.PaymentMethod.BillingAddress = billingAddressData;
						paymentManager.PaymentMethod.BillingFirstName = orderData.Customer.FirstName;
						paymentManager.PaymentMethod.BillingLastName = orderData.Customer.LastName;
						paymentManager.CurrencyId = orderData.Currency.Id;
						paymentManager.OrderId = orderId;
						paymentManager.Order = orderData;
						paymentManager.CustomerId = orderData.Customer.Id;
						paymentManager.CapturePreauthorization(orderPayments[0].TransactionId);

						if (paymentManager.IsSubmissionSuccess == false)
						{
							throw new AuthorizationException(paymentManager.SubmissionError, paymentManager.Authorization.Message);
						}
						else
						{
							orderPayments[0].CapturedOn = paymentManager.Authorization.CapturedOn;
							if (orderPayments[0].CapturedOn == System.DateTime.MinValue)
							{
								orderPayments[0].CapturedOn = System.DateTime.UtcNow;
							}
							FulfillmentDal.UpdateOrderPayment(orderPayments[0]);
						}
					}
				}
			}
			else // use the passed in orderpaymentId
			{
				// now that we have the payment information (including the gateway), let's Capture the payment.
				OrderPaymentData orderPayment = GetOrderPayment(paymentId);

				// we can only capture once per transaction id.
				if (orderPayment.OrderId == orderId && (orderPayment.CapturedOn == System.DateTime.MinValue || orderPayment.CapturedOn == System.DateTime.MaxValue))
				{
					// hopefully this gateway supports capture
					paymentManager.SetProvider(orderPayment.Gateway);
					paymentManager.InTestMode = this.RequestInformation.CommerceSettings.TestMode;
					paymentManager.Authorization = new PaymentAuthorization();

					if (orderPayment.PaymentType.ToLower() == typeof(CheckPayment).ToString().ToLower())
					{
						paymentManager.PaymentMethod = new CheckPayment();
					}
					else
					{
						//other types like PayPal.GoogleCheckout don't need an instance of a method
						paymentManager.PaymentMethod = new PaymentMethod();
					}

					paymentManager.PaymentMethod.BillingAddress = billingAddressData;
					paymentManager.PaymentMethod.BillingFirstName = orderData.Customer.FirstName;
					paymentManager.PaymentMethod.BillingLastName = orderData.Customer.LastName;
					paymentManager.CurrencyId = orderData.Currency.Id;
					paymentManager.OrderId = orderId;
					paymentManager.Order = orderData;
					paymentManager.CustomerId = orderData.Customer.Id;
					paymentManager.CapturePreauthorization(orderPayment.TransactionId);

					if (paymentManager.IsSubmissionSuccess == false)
					{
						throw new AuthorizationException(paymentManager.SubmissionError, paymentManager.Authorization.Message);
					}
					else
					{
						orderPayment.CapturedOn = paymentManager.Authorization.CapturedOn;
						if (orderPayment.CapturedOn == System.DateTime.MinValue)
						{
							orderPayment.CapturedOn = System.DateTime.UtcNow;
						}
						FulfillmentDal.UpdateOrderPayment(orderPayment);
					}
				}
			} // end of capture by paymentId
			LogMessage(String.Concat(orderData.Id.ToString(),"is captured."), orderData);
}


		/// <summary>
		/// Void order transaction
		/// </summary>
		/// <param name="orderId"></param>
		public void Void(long orderId)
		{
			Void(orderId, -1);
			return;
		}

		/// <summary>
		/// Voids a reference to an order payment. Will use the 1st one in the list
		/// if an invalid paymentid is passed in
		/// </summary>
		/// <param name="orderId"></param>
		/// <param name="paymentId"></param>
		public void Void(long orderId, long paymentId)
		{
			OrderData orderData = GetItem(orderId);
			List<OrderPaymentData> orderPayments = null;
			AddressData billingAddressData = null;

			billingAddressData = ObjectFactory.GetAddress(RequestInformation).GetItem(orderData.BillingAddressId);

			// create a payment using the gateway name from this record
			IPaymentManager paymentManager = ObjectFactory.GetPaymentManager();

			if (paymentId == -1)
			{
				// now that we have the payment information (including the gateway), let's Void the payment.
				orderPayments = GetPaymentsForOrder(orderId);

				// we can only void once per transaction id.
				if (orderPayments.Count > 0)
				{
					paymentManager.SetProvider(orderPayments[0].Gateway);
					if (orderPayments[0].VoidedDate == System.DateTime.MinValue || orderPayments[0].VoidedDate == System.DateTime.MaxValue)
					{
						paymentManager.InTestMode = this.RequestInformation.CommerceSettings.TestMode;
						paymentManager.Authorization = new PaymentAuthorization();

						if (orderPayments[0].PaymentType.ToLower() == typeof(CheckPayment).ToString().ToLower())
						{
							paymentManager.PaymentMethod = new CheckPayment();
						}
						else
						{
							//other types like PayPal.GoogleCheckout don't need an instance of a method
							paymentManager.PaymentMethod = new PaymentMethod();
						}

						paymentManager.PaymentMethod.BillingAddress = billingAddressData;
						paymentManager.PaymentMethod.BillingFirstName = orderData.Customer.FirstName;
						paymentManager.PaymentMethod.BillingLastName = orderData.Customer.LastName;
						paymentManager.CurrencyId = orderData.Currency.Id;
						paymentManager.OrderId = orderId;
						paymentManager.Order = orderData;
						paymentManager.CustomerId = orderData.Customer.Id;
						if (orderPayments[0].TransactionId != "")
						{
							paymentManager.Void(orderPayments[0].TransactionId);
						}
						else
						{
							paymentManager.Void(orderPayments[0].RecurringTransactionId);
						}

						if (paymentManager.IsSubmissionSuccess == false)
						{
							throw new AuthorizationException(paymentManager.SubmissionError, paymentManager.Authorization.Message);
						}
						else
						{
							orderPayments[0].VoidedDate = paymentManager.Authorization.VoidedOn;
							if (orderPayments[0].VoidedDate == System.DateTime.MinValue)
							{
								orderPayments[0].VoidedDate = System.DateTime.UtcNow;
							}
							FulfillmentDal.UpdateOrderPayment(orderPayments[0]);
						}
					}
				}
			}
			else // use the passed in orderpaymentId
			{
				// now that we have the payment information (including the gateway), let's Void the payment.
				OrderPaymentData orderPayment = GetOrderPayment(paymentId);

				// we can only void once per transaction id.
				if (orderPayment.OrderId == orderId && (orderPayment.VoidedDate == System.DateTime.MinValue || orderPayment.VoidedDate == System.DateTime.MaxValue))
				{
					// hopefully this gateway supports Void
					paymentManager.SetProvider(orderPayment.Gateway);
					paymentManager.InTestMode = this.RequestInformation.CommerceSettings.TestMode;
					paymentManager.Authorization = new PaymentAuthorization();

					if (orderPayment.PaymentType.ToLower() == typeof(CheckPayment).ToString().ToLower())
					{
						paymentManager.PaymentMethod = new CheckPayment();
					}
					else
					{
						//other types like PayPal.GoogleCheckout don't need an instance of a method
						paymentManager.PaymentMethod = new PaymentMethod();
					}

					paymentManager.PaymentMethod.BillingAddress = billingAddressData;
					paymentManager.PaymentMethod.BillingFirstName = orderData.Customer.FirstName;
					paymentManager.PaymentMethod.BillingLastName = orderData.Customer.LastName;
					paymentManager.CurrencyId = orderData.Currency.Id;
					paymentManager.OrderId = orderId;
					paymentManager.Order = orderData;
					paymentManager.CustomerId = orderData.Customer.Id;
					if (orderPayment.TransactionId != "")
					{
						paymentManager.Void(orderPayment.TransactionId);
					}
					else
					{
						paymentManager.Void(orderPayment.RecurringTransactionId);
					}

					if (paymentManager.IsSubmissionSuccess == false)
					{
						throw new AuthorizationException(paymentManager.SubmissionError, paymentManager.Authorization.Message);
					}
					else
					{
						orderPayment.VoidedDate = paymentManager.Authorization.VoidedOn;
						if (orderPayment.VoidedDate == System.DateTime.MinValue)
						{
							orderPayment.VoidedDate = System.DateTime.UtcNow;
						}
						FulfillmentDal.UpdateOrderPayment(orderPayment);
					}
				}
			}// end of void by paymentId
			LogMessage(String.Concat(orderData.Id.ToString(), "is cancelled."), orderData);
}

		/// <summary>
		/// Mark the payment as settled.
		/// </summary>
		/// <param name="orderId">Order ID</param>
		public void MarkPaymentAsSettled(long orderId)
		{
			// if we don't pass a paymentId to the capture method, assume that
			// we want the FIRST one in the list of orderpayments for this order
			this.MarkPaymentAsSettled(orderId, -1);

			return;
		}

		/// <summary>
		/// Marks the payment for the specified paymentId as settled
		/// </summary>
		/// <param name="orderId"></param>
		/// <param name="paymentId"></param>
		public void MarkPaymentAsSettled(long orderId, long paymentId)
		{
			// fetch the order
			OrderData orderData = GetItem(orderId);

			// create a payment using the gateway name from this record
			IPaymentManager paymentManager = ObjectFactory.GetPaymentManager();

			if (paymentId == -1)
			{
				// now that we have the payment information (including the gateway), let's rate this order as settled.
				List<OrderPaymentData> orderPayments = GetPaymentsForOrder(orderId);

				// we can only capture once per transaction id.
				if (orderPayments.Count > 0)
				{
					if (orderPayments[0].SettledDate == System.DateTime.MinValue)
					{
						// use UTC when storing DateTime values in the DB
						orderPayments[0].SettledDate = DateTime.UtcNow;

						// update this row in the database
						FulfillmentDal.UpdateOrderPayment(orderPayments[0]);
					}
				}
			}
			else // passing in a specific order payment id
			{
				// now that we have the payment information (including the gateway), let's rate this order as settled.
				OrderPaymentData orderPayment = GetOrderPayment(paymentId);

				if (orderPayment.OrderId != orderId)
				{
					return;
				}

				if (orderPayment.SettledDate == System.DateTime.MinValue)
				{
					// use UTC when storing DateTime values in the DB
					orderPayment.SettledDate = DateTime.UtcNow;

					// update this row in the database
					FulfillmentDal.UpdateOrderPayment(orderPayment);
				}
			}
		}

		/// <summary>
		/// Marks the order as a fraud
		/// </summary>
		/// <param name="orderId"></param>
		public void MarkAsFraud(long orderId)
		{
			SetOrderStatus(orderId, EkEnumeration.OrderStatus.Fraud);
		}

		/// <summary>
		/// Places the order on hold right away for the provided order id.
		/// </summary>
		/// <param name="orderId"></param>
		public void SetOrderToHold(long orderId)
		{
			SetOrderStatus(orderId, EkEnumeration.OrderStatus.Hold);
		}

		/// <summary>
		/// Sets the status for the provided order id
		/// </summary>
		/// <param name="orderId"></param>
		/// <param name="newStatus"></param>
		public void SetOrderStatus(long orderId, EkEnumeration.OrderStatus newStatus)
		{
			SetOrderStatus(orderId, newStatus, false);
		}

		/// <summary>
		/// Sets the status for the provided order id
		/// </summary>
		/// <param name="orderId"></param>
		/// <param name="newStatus"></param>
		/// <param name="suppressWorkflowEvent"></param>
		public void SetOrderStatus(long orderId, EkEnumeration.OrderStatus newStatus, bool suppressWorkflowEvent)
		{
			OrderData order = this.FulfillmentDal.GetOrder(orderId);
			order.Status = newStatus;
			this.UpdateOrder(order, suppressWorkflowEvent);
		}

		public void SetNotes(long orderId, string orderNotes)
		{
			OrderData order = this.FulfillmentDal.GetOrder(orderId);
			order.SpecialInstructions = orderNotes;
			this.UpdateOrder(order, true);
		}

		/// <summary>
		/// Performs actions and validation based on the previous and new order status
		/// </summary>
		/// <param name="updatedOrder"></param>
		/// <param name="currentStatus">The current status of the updatedOrder</param>
		private void ProcessStatusChange(OrderData updatedOrder, EkEnumeration.OrderStatus currentStatus, bool suppressWorkflowEvent)
		{
			// no change?  Do nothing
			if (currentStatus == updatedOrder.Status)
			{
				return;
			}

			// first, determine if the change is allowed given pre-existing values in the db and data sent in via the orderData param
			if (!this.ValidStatusChange(currentStatus, updatedOrder.Status))
			{
				this.LogMessage("Error trying to update order Id " + updatedOrder.Id.ToString() + " to status " + Enum.GetName(typeof(EkEnumeration.OrderStatus), currentStatus), "Commerce", updatedOrder.Id);
				EkException.ThrowException(new Jallavik.Cms.Common.CmsException(Errors.Order_InvalidStatusChange));
			}

			// now, handle the appropriate work for a given order status.
			switch (updatedOrder.Status)
			{
				case Jallavik.Cms.Common.EkEnumeration.OrderStatus.Shipped:
					updatedOrder.Parts[0].DateShipped = DateTime.UtcNow;
					this.FulfillmentDal.UpdateOrderPart(updatedOrder.Parts[0]);
					//Raise the order shipped event
					if (!suppressWorkflowEvent)
						this.fulfillmentmanager.OnOrderShipped(updatedOrder);
					break;

				case Jallavik.Cms.Common.EkEnumeration.OrderStatus.Cancelled:
					// update inventory levels for any items on the Order
					this.RollbackOrderInventory(updatedOrder.Id);
					//Raise the order cancelled event
					if (!suppressWorkflowEvent)
						this.fulfillmentmanager.OnOrderCancelled(updatedOrder);
					this.UpdateCustomerOrderTotal(updatedOrder.Customer.Id, decimal.MinusOne * updatedOrder.OrderTotal, -1, updatedOrder.Currency.Id);
					break;

				case Jallavik.Cms.Common.EkEnumeration.OrderStatus.Fraud:
					// update inventory levels for any items on the Order
					this.RollbackOrderInventory(updatedOrder.Id);
					//Raise the order Fraud event
					try
					{
						if (!suppressWorkflowEvent)
						{
							this.fulfillmentmanager.OnOrderFraud(updatedOrder);
						}
					}
					catch (Exception ex)
					{
						EkException.LogException(ex);
					}
					this.UpdateCustomerOrderTotal(updatedOrder.Customer.Id, decimal.MinusOne * updatedOrder.OrderTotal, -1, updatedOrder.Currency.Id);
					break;
				case Jallavik.Cms.Common.EkEnumeration.OrderStatus.Completed:
					updatedOrder.DateCompleted = DateTime.UtcNow;
					break;
				case Jallavik.Cms.Common.EkEnumeration.OrderStatus.Hold:
				default:
					return;
			}
		}

		/// <summary>
		/// Sends a notification to CMS for workflow integration.
		/// Based on the order status the event is raised in the relevant workflow
		/// 
		/// </summary>
		/// <param name="orderData"></param>
		/// <Example>
		///To attach a workflow event to the Order Cancelled event, the workflow xoml
		///will have a OnWorkflowChanged event of RaiseOrderCancelledEvent. This can be set in the workflow designer
		/// </Example>
		private void RaiseWorkflowEvent(OrderData orderData)
		{
			try
			{
				if (fulfillmentmanager.Provider.ProviderName.ToLower() == "workflow")
				{
					switch (orderData.Status)
					{
						case Jallavik.Cms.Common.EkEnumeration.OrderStatus.Shipped:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderShippedEvent", orderData.Id);
							break;
						case Jallavik.Cms.Common.EkEnumeration.OrderStatus.Cancelled:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderCancelledEvent", orderData.Id);
							break;
						case Jallavik.Cms.Common.EkEnumeration.OrderStatus.Fraud:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderFraudEvent", orderData.Id);
							break;
					}
				}
			}
			catch	//Swallow the exception to ensure the order flow is not disturbed even if the Workflow event fails.
			{
				
			}
		}
		/// <summary>
		/// Sends a notification to CMS for workflow integration.
		/// Based on the order status the event is raised in the relevant workflow
		/// 
		/// </summary>
		/// <param name="orderId"></param>
		/// <param name="orderEvent">The order event that needs to be raised</param>
		/// <Example>
		///To attach a workflow event to the Order Cancelled event, the workflow xoml
		///will have a OnWorkflowChanged event of RaiseOrderCancelledEvent. This can be set in the workflow designer
		/// </Example>
		public void RaiseWorkflowEvent(long orderId, EkEnumeration.OrderWorkflowEvent orderEvent)
		{
			OrderData orderData = GetItem(orderId);
			RaiseWorkflowEvent(orderData, orderEvent);
		}

		/// <summary>
		/// Sends a notification to CMS for workflow integration.
		/// Based on the order status the event is raised in the relevant workflow
		/// 
		/// </summary>
		/// <param name="orderData"></param>
		/// <param name="orderEvent">The order event that needs to be raised</param>
		/// <Example>
		///To attach a workflow event to the Order Cancelled event, the workflow xoml
		///will have a OnWorkflowChanged event of RaiseOrderCancelledEvent. This can be set in the workflow designer
		/// </Example>
		public void RaiseWorkflowEvent(OrderData orderData, Jallavik.Cms.Common.EkEnumeration.OrderWorkflowEvent orderEvent)
		{
			try
			{
				if (fulfillmentmanager.Provider.ProviderName.ToLower() == "workflow")
				{
					switch (orderEvent)
					{
						case EkEnumeration.OrderWorkflowEvent.OrderUpdated:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderUpdatedEvent", orderData.Id);
							break;
						case EkEnumeration.OrderWorkflowEvent.OrderCancelled:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderCancelledEvent", orderData.Id);
							break;
						case EkEnumeration.OrderWorkflowEvent.OrderFraud:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderFraudEvent", orderData.Id);
							break;
						case EkEnumeration.OrderWorkflowEvent.OrderCaptured:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderCapturedEvent", orderData.Id);
							break;
						case EkEnumeration.OrderWorkflowEvent.OrderShipped:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderShippedEvent", orderData.Id);
							break;
						case EkEnumeration.OrderWorkflowEvent.OrderProcessed:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderProcessedEvent", orderData.Id);
							break;
						case EkEnumeration.OrderWorkflowEvent.OrderPayment:
							Jallavik.Workflow.Runtime.WorkflowHandler.RaiseEventOnWorkflow(orderData.WorkflowId, "RaiseOrderPaymentEvent", orderData.Id);
							break;
						default:
							break;
					}
				}
			}
			catch (Exception ex)	//Swallow the exception to ensure the order flow is not disturbed even if the Workflow event fails.
			{
				Log.WriteError(string.Concat("Error raising workflow event. ", ex.Message));
			}
		}

		public EkEnumeration.OrderStatus GetOrderStatus(long orderId)
		{
			return FulfillmentDal.GetOrderStatus(orderId);
		}

		/// <summary>
		/// Updates a order record.
		/// </summary>
		/// <param name="order"></param>
		public OrderData UpdateOrder(OrderData order)
		{
			CheckLogin();
			UpdateOrder(order, false);
			return order;
		}
		private void UpdateOrder(OrderData order, bool suppressWorkFlowEvent)
		{
			if (RequestInformation.CommerceSettings.OrderProcessingDisabled)
			{
				throw new Exception("Order Processing is disabled");
			}

			Dictionary<string, object> logProperties = new Dictionary<string, object> {
				{"UserId",RequestInformation.UserId},
				{"IPAddress",order.ClientIP},
				{"OrderId",order.Id}
			};
			Log.WriteMessage(
			String.Format("User {0} updating order", RequestInformation.CallerId) + " for order " + order.Id.ToString(),
			"CommerceOrder",
			logProperties);
			OrderData originalOrderData = GetItem(order.Id);
			if (originalOrderData.Status != order.Status)
			{
				ProcessStatusChange(order, originalOrderData.Status, suppressWorkFlowEvent);
			}
			FulfillmentDal.UpdateOrder(order);

			if (originalOrderData.Status != order.Status)
			{
				Log.WriteMessage(
				String.Format("User {0} updated order status; set to {1}", RequestInformation.CallerId, order.Status) + " for order " + order.Id.ToString(),
				"CommerceOrder",
				logProperties);
				OnAfterStatusChanged(order, originalOrderData.Status);
			}
		}

		#endregion  //Updates

		#region Reporting

		/// <summary>
		/// Gets report data for orders that match the criteria
		/// </summary>
		/// <param name="criteria"></param>
		/// <returns></returns>
		public OrderReportData GetReport(Criteria<OrderProperty> criteria)
		{
			return this.FulfillmentDal.GetReport(criteria, 0, EkEnumeration.TopProductsSortType.Quantity);
		}

		/// <summary>
		/// Gets report data for orders that match the criteria plus the top X products
		/// </summary>
		/// <param name="criteria"></param>
		/// <param name="topProducts"></param>
		/// <param name="sortBy"></param>
		/// <returns></returns>
		public OrderReportData GetReport(Criteria<OrderProperty> criteria, int topProducts, EkEnumeration.TopProductsSortType sortBy)
		{
			return this.FulfillmentDal.GetReport(criteria, topProducts, sortBy);
		}

		#endregion

		public EmailMessageData GetOrderMessage(Jallavik.Cms.Common.EkEnumeration.EmailMessageTypes messageType, long orderId)
		{
			// override the state of UserCulture as needed:
			var prevCulture = RequestInformation.ContentLanguage;
			if (RequestInformation.ContentLanguage != RequestInformation.UserCulture && RequestInformation.UserCulture > 0)
				RequestInformation.ContentLanguage = RequestInformation.UserCulture;
			EmailMessageData[] messageArray = new EkContent(RequestInformation).GetDefaultSubscriptionMessage(messageType);
			RequestInformation.ContentLanguage = prevCulture;
			if (messageArray == null || (messageArray.Length == 0))
			{
				return null;
			}
			EmailMessageData message = messageArray[0];
			this.ReplaceMessageTokens(message, orderId);
			return message;
		}

		public EmailMessageData GetOrderMessage(long messageId, long orderId)
		{
			// override the state of UserCulture as needed:
			var prevCulture = RequestInformation.ContentLanguage;
			if (RequestInformation.ContentLanguage != RequestInformation.UserCulture)
			{
				RequestInformation.ContentLanguage = RequestInformation.UserCulture;
				if (RequestInformation.UserCulture > 0)
					RequestInformation.ContentLanguage = RequestInformation.UserCulture;

			}
			EmailMessageData message = (new EkContent(RequestInformation).GetSubscriptionMessage(messageId));
			RequestInformation.ContentLanguage = prevCulture;
			if (message == null)
			{
				return null;
			}
			this.ReplaceMessageTokens(message, orderId);
			return message;
		}

		private void ReplaceMessageTokens(EmailMessageData message, long orderId)
		{
			OrderData order = this.GetItem(orderId);
			string culture = this.RequestInformation.CommerceSettings.CurrencyCultureCode;
			if (order.Currency.Id != this.RequestInformation.CommerceSettings.CurrencyId)
			{
				CurrencyData orderCurrency = ObjectFactory.GetCurrency().GetItem(order.Currency.Id);
				if (orderCurrency != null)
				{
					culture = orderCurrency.CultureCode;
				}
			}
			ReplaceMessageTokens(message, order, culture);
		}

		private void ReplaceMessageTokens(EmailMessageData message, OrderData order, string currencyCultureCode)
		{
			int itemStart = 0;
			int itemEnd = 0;
			string messageText = message.Text;
			itemStart = messageText.IndexOf("@OrderItemStart@");
			itemEnd = messageText.IndexOf("@OrderItemEnd@") + 14;
			if (itemStart > 0 && itemEnd > 0)
			{
				string orderItem = messageText.Substring(itemStart, itemEnd - itemStart);
				messageText = messageText.Replace(orderItem, "@OrderLine@");
				orderItem = orderItem.Replace("@OrderItemStart@", string.Empty);
				orderItem = orderItem.Replace("@OrderItemEnd@", string.Empty);
				StringBuilder builder = new StringBuilder();
				foreach (OrderPartData orderPart in order.Parts)
				{
					foreach (OrderLineData orderLine in orderPart.Lines)
					{
						builder.Append(ReplaceMessageTokens(orderItem, orderLine, currencyCultureCode));
					}
				}
				messageText = messageText.Replace("@OrderLine@", builder.ToString());
			}
			messageText = ReplaceMessageTokens(messageText, order, currencyCultureCode);
			message.Subject = this.ReplaceMessageTokens(message.Subject, order, currencyCultureCode);
			message.Text = messageText;
		}

		private string ReplaceMessageTokens(string message, OrderData order, string currencyCultureCode)
		{
			message = message.Replace("@CustomerFirstName@", order.Customer.FirstName);
			message = message.Replace("@CustomerLastName@", order.Customer.LastName);
			message = message.Replace("@OrderId@", order.Id.ToString());
			message = message.Replace("@OrderSubTotal@", Jallavik.Cms.Common.EkFunctions.FormatCurrency(order.Subtotal, currencyCultureCode));
			message = message.Replace("@OrderTotal@", Jallavik.Cms.Common.EkFunctions.FormatCurrency(order.OrderTotal, currencyCultureCode));
			message = message.Replace("@OrderShippingTotal@", Jallavik.Cms.Common.EkFunctions.FormatCurrency(order.ShippingTotal, currencyCultureCode));
			message = message.Replace("@OrderCouponTotal@", Jallavik.Cms.Common.EkFunctions.FormatCurrency(order.CouponTotal, currencyCultureCode));
			message = message.Replace("@OrderTaxTotal@", Jallavik.Cms.Common.EkFunctions.FormatCurrency(order.TaxTotal, currencyCultureCode));
			message = message.Replace("@TrackingUrl@", ShipmentProviderManager.Provider.GetTrackingUrl(order.Parts[0].TrackingNumber));

			return message;
		}

		private string ReplaceMessageTokens(string message, OrderLineData orderLine, string currencyCultureCode)
		{
			message = message.Replace("@OrderItemTitle@", orderLine.ProductTitle);
			message = message.Replace("@OrderItemSalePrice@", Jallavik.Cms.Common.EkFunctions.FormatCurrency(orderLine.PriceEach, currencyCultureCode));
			message = message.Replace("@OrderItemQuantity@", orderLine.Quantity.ToString());
			message = message.Replace("@OrderItemTotal@", Jallavik.Cms.Common.EkFunctions.FormatCurrency(orderLine.PriceTotal, currencyCultureCode));

			return message;
		}

		private bool ValidStatusChange(EkEnumeration.OrderStatus currentStatus, EkEnumeration.OrderStatus newStatus)
		{

			if (RequestInformation.CommerceSettings.OrderProcessingDisabled)
			{
				throw new Exception("Order Processing is disabled");
			}

			bool isValidChange = true;

			if (currentStatus == EkEnumeration.OrderStatus.Completed)
			{
				if (newStatus == EkEnumeration.OrderStatus.Cancelled || newStatus == EkEnumeration.OrderStatus.Fraud)
				{
					isValidChange = false;
				}
				return isValidChange;
			}

			return isValidChange;
		}

		private void UpdateCustomerOrderTotal(long customerId, decimal orderValue, int orderTotal, int currencyId)
		{
			if (currencyId != this.RequestInformation.CommerceSettings.DefaultCurrencyId)
			{
				ExchangeRate exRate = new Commerce.ExchangeRate(RequestInformation);
				ExchangeRateData exRateData = exRate.GetCurrentExchangeRate(this.RequestInformation.CommerceSettings.DefaultCurrencyId, currencyId);
				this.FulfillmentDal.UpdateCustomerOrderTotal(customerId, (1 / exRateData.Rate) * orderValue, orderTotal, null);
			}
			else
			{
				this.FulfillmentDal.UpdateCustomerOrderTotal(customerId, orderValue, orderTotal, null);
			}
		}

		private OrderPaymentData CreatePayment(long orderId, PaymentAuthorization authorization)
		{
			return new OrderPaymentData() { OrderId = orderId, AuthorizedOn = authorization.AuthorizedOn, CapturedOn = authorization.CapturedOn, Gateway = authorization.Gateway, TransactionId = authorization.TransactionId, RecurringTransactionId = authorization.RecurringTransactionId };
		}

		/// <summary>
		/// Use KVPs to include the supplied category in the log
		/// </summary>
		/// <param name="message"></param>
		/// <param name="category"></param>
		/// <param name="orderId"></param>
		private void LogMessage(string message, string category, long orderId)
		{
			LogMessage(message, new[] { category }, orderId);
		}
		/// <summary>
		/// Use KVPs to include supplied categories in the log
		/// </summary>
		/// <param name="message"></param>
		/// <param name="categories"></param>
		/// <param name="orderId"></param>
		private void LogMessage(string message, IEnumerable<string> categories, long orderId)
		{
			Dictionary<string, object> properties = GetLogProperties();
			properties.Add("OrderId", orderId);

			Log.WriteMessage(message, categories, properties);
		}
		private void LogMessage(string message, OrderData orderData)
		{
			Log.WriteMessage(
			message,
			"CommerceOrder",
			new Dictionary<string, object> {
				{"UserId",RequestInformation.UserId},
				{"IPAddress",orderData.ClientIP},
				{"OrderId",orderData.Id}
			});
		}

		private void SendReceivedEmailtoAdmin(OrderData oData)
		{
			string adminEmail = RequestInformation.CommerceSettings.AdminEmail;
			// send Email to admin
			if (!String.IsNullOrEmpty(adminEmail))
			{
				try
				{
					EmailMessageData TempEmailMsg = GetOrderMessage(EkEnumeration.EmailMessageTypes.OrderReceived, oData.Id);
					if (TempEmailMsg != null)
					{
						System.Net.Mail.SmtpClient smtpMessage = new System.Net.Mail.SmtpClient();
						System.Net.Mail.MailMessage myMessage = new System.Net.Mail.MailMessage();
						myMessage.From = new System.Net.Mail.MailAddress(adminEmail);
						myMessage.To.Add(adminEmail);
						myMessage.Subject = TempEmailMsg.Subject;
						myMessage.Body = TempEmailMsg.Text;
						myMessage.IsBodyHtml = true;

						smtpMessage.Host = RequestInformation.SMTPServerName;
						smtpMessage.Port = RequestInformation.SMTPPort;

						smtpMessage.Credentials = new System.Net.NetworkCredential(
							RequestInformation.SMTPUsername,
							Jallavik.Cms.Common.EkFunctions.EncodeString(false, RequestInformation.SMTPPassword)
						);

						//New flag to determine if email sent should be SSL encypted or not
						smtpMessage.EnableSsl = RequestInformation.SMTPEnableSsl;

						smtpMessage.Send(myMessage);

						LogMessage("OrderReceived Email Sent to Commerce Admin", "CommerceOrder", oData.Id);
					}
				}
				catch (Exception ex)
				{
					EkException.LogException(ex);
				}
			}
		}

		/// <summary>
		/// Check to ensure user is logged in. Throws an exception if not
		/// </summary>
		private void CheckLogin()
		{
			if (RequestInformation.UserId == 0)
			{
				throw new CmsException(MessageRef.GetMessage("com: user does not have permission"));
			}
		}

		#region Events

		/// <summary>
		/// Event triggered before an order is placed.
		/// </summary>
		/// <param name="basketData"></param>
		protected void OnBeforeOrderPlaced(BasketData basketData)
		{
			var e = new Jallavik.Cms.Extensibility.CmsEventArgs(basketData.Id, RequestInformation);
			e.RequestInformation = RequestInformation;
			foreach (OrderStrategy strategy in StrategyList)
			{
				strategy.OnBeforeOrderPlaced(basketData, e);

				if (e.IsCancelled)
				{
					Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults validationResults = new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults();
					validationResults.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(e.CancellationMessage, basketData, "", "", null));
					throw new CmsException(e.CancellationMessage, validationResults);
				}
			}
		}

		/// <summary>
		/// Event triggered after an order is placed.
		/// </summary>
		/// <param name="orderData"></param>
		protected void OnAfterOrderPlaced(OrderData orderData)
		{
			foreach (OrderStrategy strategy in StrategyList)
			{
				Jallavik.Cms.Extensibility.CmsEventArgs e = new Jallavik.Cms.Extensibility.CmsEventArgs(orderData.Id, RequestInformation);
				strategy.OnAfterOrderPlaced(orderData, e);
			}
		}

		/// <summary>
		/// Event triggered after an order's status is changed.
		/// </summary>
		/// <param name="orderData"></param>
		/// <param name="previousStatus"></param>
		protected void OnAfterStatusChanged(OrderData orderData, EkEnumeration.OrderStatus previousStatus)
		{
			foreach (OrderStrategy strategy in StrategyList)
			{
				Jallavik.Cms.Extensibility.CmsEventArgs e = new Jallavik.Cms.Extensibility.CmsEventArgs(orderData.Id, RequestInformation);
				strategy.OnAfterStatusChange(orderData, previousStatus, e);
			}
		}

		#endregion

		#region PlaceOrder

		/// <summary>
		/// Creates an order based on the data in the basket.
		/// </summary>
		/// <param name="basketId">This is a basket ID that has been converted to an order.</param>
		/// <param name="customerId">the customer for this order (must me a real customer)</param>
		/// <param name="orderPayment"></param>
		/// <param name="specialInstructions">This order's special instructions from the customer.</param>
		/// <returns></returns>
		public OrderData PlaceOrder(long basketId, long customerId, long billingId, long shippingId, long shippingMethod, PaymentMethod orderPayment, string specialInstructions)
		{
			CheckLogin();

			return PlaceOrder(basketId, customerId, billingId, shippingId, shippingMethod, orderPayment, specialInstructions, RequestInformation.HostUrl);
		}

		/// <summary>
		/// Creates an order based on the data in the basket.
		/// </summary>
		/// <param name="basketId">This is a basket ID that has been converted to an order.</param>
		/// <param name="customerId">the customer for this order (must me a real customer)</param>
		/// <param name="orderPayment"></param>
		/// <param name="specialInstructions">This order's special instructions from the customer.</param>
		/// <param name="httpHost">Site Url</param>
		/// <returns></returns>
		public OrderData PlaceOrder(long basketId, long customerId, long billingAddressId, long shippingAddressId, long shippingMethodId, PaymentMethod orderPayment, string specialInstructions, string httpHost)
		{
			List<SubscriptionProductData> subscriptionProductList = new List<SubscriptionProductData>();

			if (RequestInformation.CommerceSettings.OrderProcessingDisabled)
			{
				throw new Exception("Order Processing is disabled on this site.");
			}

			// pieces and parts
			IAddress addressManager = ObjectFactory.GetAddress();
			IBasketManager basketManager = ObjectFactory.GetBasketManager();
			IShippingMethod shippingMethodManager = ObjectFactory.GetShippingMethod();
			ICurrency currencyManager = ObjectFactory.GetCurrency(RequestInformation);

			// basket requires the RequestInformation object to be set; provide it to the manager
			basketManager.RequestInformation = this.RequestInformation;

			Basket basketData = basketManager.GetBasket(basketId);
			OrderData orderData = null;	//We'll return this

			AddressData orderBillingAddress;
			AddressData orderShippingAddress = null;
			EkEnumeration.CustomerType customerType = EkEnumeration.CustomerType.Guest;
			ShippingMethodData shippingMethodData = shippingMethodId > 0 ? shippingMethodManager.GetItem(shippingMethodId) : new ShippingMethodData();
			CurrencyData currency = currencyManager.GetItem(RequestInformation.CommerceSettings.CurrencyId);

			// ensure we have a basket
			if (basketData.Id > 0)
			{
				DbTransaction transaction = null;
				long orderId = 0;
				long orderPartId = 0;
				decimal subtotalValue = new decimal(0.00);

				try
				{
					OnBeforeOrderPlaced(basketData);

					ValidationResults results = ValidateOrderInventory(basketData);

					if (!results.IsValid)
					{
						throw new Jallavik.Cms.Common.CmsException(Errors.Order_CannotProcessUnavaibale, results);
					}

					// identify the customer and billing information
					CustomerData customerData = ObjectFactory.GetCustomer(RequestInformation).GetItem(customerId);
					orderBillingAddress = addressManager.GetItem(billingAddressId);
					if (shippingAddressId > 0 && billingAddressId != shippingAddressId)
					{
						orderShippingAddress = addressManager.GetItem(shippingAddressId);
					}

					// customer type is based on whether they bought something before.
					if (customerData.TotalOrderValue > 0)
					{
						customerType = EkEnumeration.CustomerType.Repeat;
					}

					if (orderPayment.BillingAddress == null)
					{
						orderPayment.BillingAddress = orderBillingAddress;
					}

					if (string.IsNullOrEmpty(orderPayment.BillingFirstName) || string.IsNullOrEmpty(orderPayment.BillingLastName))
					{
						orderPayment.BillingFirstName = customerData.FirstName;
						orderPayment.BillingLastName = customerData.LastName;
					}
					using (CmsTransactionManager transactionManager = this.FulfillmentDal.BeginTransaction())
					{
						// all of this writing to the database needs to use the same transaction
						transaction = transactionManager.Transaction;

						try
						{
							// add a generic order
							orderData = new OrderData();
							orderData.Currency = currency;
							orderData.CustomerType = customerType;
							orderData.ClientIP = RequestInformation.RemoteIP;
							orderData.VisitorId = RequestInformation.ClientTellaraGUID;
							orderData.Customer = customerData;
							orderData.HttpHost = httpHost;
							orderData.SpecialInstructions = specialInstructions;
							orderData.BillingAddressId = billingAddressId;
							//This value will be updated later in the method
							orderData.OrderTotal = basketData.Subtotal;

							orderId = FulfillmentDal.CreateOrder(orderData, transaction);

							OrderPartData orderPartData = new OrderPartData();
							orderPartData.OrderId = orderId;
							orderPartData.ShippingMethod = shippingMethodData.Name;

							// Set Shipping Address IDs
							// Use what's in the basket first
							// If it's not there, then use what we passed in.
							if (basketData.ShippingAddressId > 0)
								orderPartData.ShippingAddressId = basketData.ShippingAddressId;
							else
								orderPartData.ShippingAddressId = shippingAddressId;

							orderPartId = FulfillmentDal.CreateOrderPart(orderPartData, transaction);

							BasketCalculator basketcalculatorData = new BasketCalculator(basketData, RequestInformation);
							basketcalculatorData.Calculate();
							if (!basketcalculatorData.ValidationResults.IsValid)
							{
								Jallavik.Cms.Instrumentation.Log.WriteError("Error calculating basket:" + Jallavik.Cms.Common.EkFunctions.GetAllValidationMessages(basketcalculatorData.ValidationResults));
								throw new CmsException("Error calculating basket:" + Jallavik.Cms.Common.EkFunctions.GetAllValidationMessages(basketcalculatorData.ValidationResults), basketcalculatorData.ValidationResults);
							}
							orderData.CouponTotal = basketcalculatorData.TotalCouponDiscount;

							foreach (AdjustedBasketItem item in basketcalculatorData.AdjustedItems)
							{

								OrderLineData orderLineData = new OrderLineData();
								orderLineData.OrderPartId = orderPartId;
								orderLineData.ProductId = item.ProductId;
								orderLineData.ProductLanguage = item.ProductLanguage;
								orderLineData.Quantity = item.Quantity;
								orderLineData.PriceEach = item.SalePrice;
								orderLineData.PriceTotal = item.AdjustedTotal;
								orderLineData.ProductTitle = item.ProductTitle;

								if (item.ProductType == EkEnumeration.CatalogEntryType.Variant)
								{
									orderLineData.VariantId = item.Variant.Id;
									orderLineData.ProductTitle += " - " + item.Variant.Title;
								}

								long orderLineId = FulfillmentDal.CreateOrderLine(orderLineData, transaction);
								// if we have configragble items, let's create records for those
								if (item.ProductType == EkEnumeration.CatalogEntryType.Configurable)
								{
									FulfillmentDal.CreateOrderLineConfig(item.Id, orderLineId, transaction);
								}

								subtotalValue = subtotalValue + orderLineData.PriceTotal;
							}

							orderPartData.Subtotal = subtotalValue;
							orderPartData.TaxTotal = basketcalculatorData.TotalTaxes;
							orderPartData.ShippingTotal = basketcalculatorData.TotalShippingCost;
							orderPartData.ShippingTaxTotal = basketcalculatorData.TotalShippingTaxes;
							orderPartData.HandlingTotal = Decimal.Zero;
							orderPartData.PartTotal = orderPartData.Subtotal + orderPartData.TaxTotal + orderPartData.ShippingTotal + orderPartData.HandlingTotal + orderPartData.ShippingTaxTotal;

							FulfillmentDal.UpdateOrderPart(orderPartData, transaction);

							// process coupon usage
							ICoupon couponManager = ObjectFactory.GetCoupon(RequestInformation);
							List<CouponData> triggeredCouponList = couponManager.GetCouponsAppliedToBasket(basketData.Id);
							if (triggeredCouponList.Count > 0)
							{
								orderData.CouponUsed = true;
								foreach (CouponData coupon in triggeredCouponList)
								{
									couponManager.ApplyCouponToOrder(coupon.Id, orderId, transaction);
									couponManager.RemoveCouponFromBasket(coupon.Id, basketData.Id, transaction);
								}
							}

							orderData.Subtotal = orderPartData.Subtotal;
							orderData.TaxTotal = orderPartData.TaxTotal;
							orderData.ShippingTotal = orderPartData.ShippingTotal;
							orderData.ShippingTaxTotal = orderPartData.ShippingTaxTotal;
							orderData.HandlingTotal = orderPartData.HandlingTotal;

							orderData.OrderTotal = orderData.Subtotal + orderData.TaxTotal + orderData.ShippingTotal + orderData.HandlingTotal + orderData.ShippingTaxTotal;

							subscriptionProductList = ProcessOrderPayments(basketcalculatorData, orderData, orderPayment, transaction, orderBillingAddress, new List<AddressData> { orderShippingAddress });

							FulfillmentDal.UpdateOrder(orderData, transaction);

							if (RequestInformation.CommerceSettings.CurrencyId != RequestInformation.CommerceSettings.DefaultCurrencyId)
							{
								ExchangeRateData exRateData = ObjectFactory.GetExchangeRate().GetCurrentExchangeRate(RequestInformation.CommerceSettings.DefaultCurrencyId, RequestInformation.CommerceSettings.CurrencyId);
								FulfillmentDal.UpdateCustomerOrderTotal(customerId, (1 / exRateData.Rate) * orderData.OrderTotal, 0, transaction);
							}
							else
							{
								FulfillmentDal.UpdateCustomerOrderTotal(customerId, orderData.OrderTotal, 0, transaction);
							}

							//Update products Total as Product Purchased field in Catalog Table
							FulfillmentDal.UpdateProductPurchased(basketId, transaction);

							LogMessage("Basket deleted", "CommerceOrder", orderData.Id);
							basketManager.DeleteBasket(basketId, transaction);

							transaction.Commit();
						}
						catch (Exception ex)
						{
							if (transaction != null) transaction.Rollback();
							Jallavik.Cms.Instrumentation.Log.WriteError("Error occured during order.  Transaction rolled back. " + ex.ToString());
							throw;
						}
					}	//CmsTransactionManager will close db here, including a reference count of the transaction

					orderData = this.GetItem(orderId);

					LogMessage("Processing Inventory", "CommerceOrder", orderData.Id);
					ProcessOrderInventory(orderData);

					LogMessage("Processing subscriptions", "CommerceOrder", orderData.Id);
					ProcessOrderSubscriptions(orderData, subscriptionProductList);

					// Fire Order Received event which would inform Workflow
					LogMessage("Raising OrderReceived Event", "CommerceOrder", orderData.Id);
					fulfillmentmanager.OnOrderReceived(orderData);

					// Send email to Commerce Admin, if so configured
					if (RequestInformation.CommerceSettings.SendOrderReceivedEmailToAdmin)
					{
						SendReceivedEmailtoAdmin(orderData);
					}

					OnAfterOrderPlaced(orderData);
				}
				catch (Exception ex)
				{
					EkException.LogException(ex);
					throw;
				}
			}
			return orderData;
		}

		public ValidationResults ValidateOrderInventory(Jallavik.Cms.Commerce.BasketData basket)
		{
			ValidationResults results = new ValidationResults();

			var inventoryManager = ObjectFactory.GetInventory();
			var catalogManager = ObjectFactory.GetCatalogEntry();

			foreach (BasketItem item in basket.Items)
			{

				//we want to check variants which are specifc items still
				long productId = item.ProductType == EkEnumeration.CatalogEntryType.Variant ? item.Variant.Id : item.ProductId;

				//if inventory management is disabled on the product, we dont need to check for inventory
				if (!item.IsInventoryManagementDisabled)
				{

					int itemCount = inventoryManager.GetUnitsInStock(productId);

					//not enough products
					if (itemCount < item.Quantity)
					{
						//some number > 0, but just not enough
						if (itemCount > 0)
						{
							results.AddResult(new ValidationResult(string.Format(Errors.Order_ItemCountNotAvailable, item.ProductTitle, itemCount.ToString()), item, "", "", null));

						}
						//out of stock
						else
						{
							results.AddResult(new ValidationResult(string.Format(Errors.Order_ItemNotAvailable, item.ProductTitle), item, "", "", null));
						}
					}

				}

				//if subscription, can you resubscribe
				if (item.ProductType == EkEnumeration.CatalogEntryType.Subscription)
				{
					SubscriptionProductData subItem = catalogManager.GetItem(productId) as SubscriptionProductData;

					if (subItem != null)
					{
						SubscriptionTypeProvider provider = SubscriptionTypeProviderManager.Providers[subItem.ProductType.SubscriptionProvider];

						if (!provider.CanReSubscribe(subItem.Id, subItem.LanguageId) && provider.IsSubscribed(subItem.Id, subItem.LanguageId, basket.UserId))
						{
							results.AddResult(new ValidationResult(string.Format(Errors.Order_CannotRepurchaseSubscription, item.ProductTitle), item, "", "", null));
						}
					}
				}
			}

			return results;
		}
		/// <summary>
		/// Given a basket, for the order, process the order payments, whether standard or subscription based
		/// </summary>
		/// <param name="basketcalculatorData"></param>
		/// <param name="order"></param>
		/// <param name="orderPayment"></param>
		/// <param name="transaction"></param>
		/// <returns></returns>
		private List<SubscriptionProductData> ProcessOrderPayments(BasketCalculatorData basketcalculatorData, OrderData order, PaymentMethod orderPayment, System.Data.Common.DbTransaction transaction, AddressData billingAddress, List<AddressData> shippingAddressList)
		{

			bool productsOnly = false;
			bool subscriptionOnly = false;

			List<SubscriptionProductData> subscriptionProductList = new List<SubscriptionProductData>();
			List<BasketItem> nonSubscriptionItems = basketcalculatorData.Basket.Items.Where(p => !p.ProductType.Equals(EkEnumeration.CatalogEntryType.Subscription)).ToList();
			decimal chargedSubscriptionTotals = new decimal(0.00);

			productsOnly = nonSubscriptionItems != null && nonSubscriptionItems.Count > 0;

			foreach (BasketItem item in basketcalculatorData.Basket.Items)
			{
				if (item.ProductType == EkEnumeration.CatalogEntryType.Subscription)
				{
					ICatalogEntry catalogEntryManager = ObjectFactory.GetCatalogEntry(RequestInformation);
					subscriptionProductList.Add((SubscriptionProductData)catalogEntryManager.GetItem(item.ProductId));
					subscriptionOnly = true;
					if (item.Quantity > 1)
					{
						Jallavik.Cms.Instrumentation.Log.WriteMessage("Only a single subscription is allowed for an item.", "Commerce");
						throw new CmsException("Only a single subscription is allowed for an item.");
					}
				}
			}

			//If there are non subscription items process the standard payment
			//If there are Subscription items Do the flow below
			for (int i = 0; i < subscriptionProductList.Count + 1; i++)
			{

				decimal amountToAuthorize = new decimal(0.00);
				SubscriptionProductData subscriptionProduct = new SubscriptionProductData();

				//when i < we have a product that has a subscription that needs to be auth'd
				if (i < subscriptionProductList.Count)
				{
					subscriptionProduct = subscriptionProductList[i];

					//get the charged amount based on discounts subscription, no shipping costs should be calculated
					amountToAuthorize = basketcalculatorData.AdjustedItems.Where(p => p.ProductId.Equals(subscriptionProduct.Id)).Select(p => p.AdjustedTotal + p.TaxesApplied).First();
					chargedSubscriptionTotals += amountToAuthorize;
				}
				else if (productsOnly)
				{
					amountToAuthorize = order.OrderTotal - chargedSubscriptionTotals;
				}

				//If there are no products and only subscriptions (it should be a very small number), the amount to auth is less than or equal to zero.
				if (amountToAuthorize > decimal.Zero)
				{
					string paymentGateway = "";

					IPaymentManager paymentManager = ObjectFactory.GetPaymentManager();

					//Whatever the gateway name is the Payment Gateway Class, use the payment gateway name
					paymentGateway = paymentManager.GatewayData.Name;

					// PayPal doesn't work based on billing address, so we need to specify which type it is.
					if (orderPayment.GetType() == typeof(PayPalPayment))
					{
						paymentManager.SetProvider("PayPal");
						paymentGateway = "PayPal";
					}
					else if (orderPayment.GetType() == typeof(GoogleCheckoutPayment))
					{
						paymentManager.SetProvider("Google");
						paymentGateway = "Google";
					}
					paymentManager.InTestMode = this.RequestInformation.CommerceSettings.TestMode;
					paymentManager.Amount = amountToAuthorize;
					paymentManager.CurrencyId = order.Currency.Id;
					paymentManager.CurrencyCode = order.Currency.AlphaIsoCode;
					paymentManager.Basket = basketcalculatorData.Basket;
					paymentManager.Order = order;
					paymentManager.Transaction = transaction;
					paymentManager.PaymentMethod = orderPayment;
					paymentManager.Authorization = new PaymentAuthorization();
					paymentManager.OrderId = order.Id;
					paymentManager.BillingAddress = billingAddress;
					paymentManager.ShippingAddressList = shippingAddressList;
					paymentManager.RequestInfo = RequestInformation;
					paymentManager.CustomerId = order.Customer.Id;

					// if we're capturing a subscription then authorize subscription, otherwise assume it's a one-time payment.
					if (subscriptionOnly && subscriptionProduct.Pricing.IsRecurringPrice)
					{
						LogMessage("Attempting Recurring Authorization for order " + order.Id, "CommerceOrder", order.Id);
						paymentManager.AuthorizeRecurringPayment(subscriptionProduct.Pricing.Recurrence);
					}
					else
					{
						LogMessage("Attempting Authorization for order " + order.Id, "CommerceOrder", order.Id);
						paymentManager.Authorize();
					}
					if (!paymentManager.IsSubmissionSuccess)
					{
						LogMessage("Authorization Failed: " + paymentManager.SubmissionError + " " + paymentManager.Authorization.Message + " for order " + order.Id, "CommerceOrder", order.Id);
						throw new AuthorizationException(paymentManager.SubmissionError, paymentManager.Authorization.Message);
					}

					LogMessage(String.Format("Authorization Successful: Transaction Id: {0}" + Environment.NewLine + "Gateway Response: {1}", paymentManager.Authorization.TransactionId, paymentManager.Authorization.Message) + " for order " + order.Id, "CommerceOrder", order.Id);

					var authorization = paymentManager.Authorization;

					// update the order to reflect the current transaction
					OrderPaymentData orderPaymentData = this.CreatePayment(order.Id, authorization);
					orderPaymentData.Currency = new CurrencyData();
					orderPaymentData.Currency.Id = order.Currency.Id;
					orderPaymentData.PaymentTotal = amountToAuthorize;
					if (orderPayment.GetType() == typeof(CreditCardPayment))
					{
						orderPaymentData.PaymentType = orderPayment.GetType().ToString().Replace("CreditCardPayment", ((CreditCardPayment)orderPayment).TypeName + "CreditCardPayment");
					}
					else
					{
						orderPaymentData.PaymentType = orderPayment.GetType().ToString();
					}
					orderPaymentData.PaymentDate = System.DateTime.UtcNow;
					orderPaymentData.Gateway = paymentGateway;
					if (orderPaymentData.AuthorizedOn == System.DateTime.MinValue)
					{
						orderPaymentData.AuthorizedOn = System.DateTime.UtcNow;
					}
					if (orderPayment.GetType() == typeof(CreditCardPayment))
					{
						if (orderPayment != null && ((CreditCardPayment)orderPayment).Number.Length > 4)
						{
							orderPaymentData.Last4Digits = ((CreditCardPayment)orderPayment).Number.Substring(((CreditCardPayment)orderPayment).Number.Length - 4, 4);
						}
					}
					FulfillmentDal.CreateOrderPayment(orderPaymentData, transaction);
					order.Payments.Add(orderPaymentData);

					LogMessage(String.Format("{0} payment created; Total: {1}, Currency {2}", orderPaymentData.PaymentType, orderPaymentData.PaymentTotal, orderPaymentData.Currency.Id) + " for order " + order.Id, "CommerceOrder", order.Id);
				}
				else if (subscriptionProductList.Count == 0)
				{
					OrderPaymentData orderPaymentData = new OrderPaymentData();
					orderPaymentData.OrderId = order.Id;
					orderPaymentData.AuthorizedOn = System.DateTime.UtcNow;
					orderPaymentData.CapturedOn = System.DateTime.UtcNow;
					orderPaymentData.TransactionId = "";
					orderPaymentData.RecurringTransactionId = "";
					orderPaymentData.Currency = new CurrencyData();
					orderPaymentData.Currency.Id = order.Currency.Id;
					orderPaymentData.PaymentTotal = order.OrderTotal;
					orderPaymentData.PaymentType = "No Payment";
					orderPaymentData.PaymentDate = System.DateTime.UtcNow;
					orderPaymentData.Gateway = "-";
					orderPaymentData.Last4Digits = "----";
					FulfillmentDal.CreateOrderPayment(orderPaymentData, transaction);
					order.Payments.Add(orderPaymentData);

					LogMessage(String.Format("{0} payment created; Total: {1}, Currency: {2}", orderPaymentData.PaymentType, orderPaymentData.PaymentTotal, orderPaymentData.Currency.Id) + " for order " + order.Id, "CommerceOrder", order.Id);
				}
			}
			return subscriptionProductList;
		}
		private void ProcessOrderSubscriptions(OrderData order, List<SubscriptionProductData> subscriptionProductList)
		{
			for (int i = 0; i < subscriptionProductList.Count; i++)
			{
				var subscriptionProduct = subscriptionProductList[i];
				string transactionId = "";
				string recurringTransactionId = "";

				if (order.Payments.Count > 0)
				{
					transactionId = order.Payments[i].RecurringTransactionId;
					recurringTransactionId = order.Payments[i].RecurringTransactionId;
				}

				SubscriptionTypeProvider provider = SubscriptionTypeProviderManager.Providers[subscriptionProduct.ProductType.SubscriptionProvider];
				provider.ProcessSubscription(order.Id, transactionId, recurringTransactionId);
			}
		}

		public void ProcessRecurringPayment(string recurringTransactionId, string transactionId, string paymentGateway)
		{
			OrderData orderData = GetItemByRecurringTransactionId(recurringTransactionId, paymentGateway);
			Criteria<OrderPaymentProperty> criteria = new Criteria<OrderPaymentProperty>();
			criteria.AddFilter(OrderPaymentProperty.OrderId, CriteriaFilterOperator.EqualTo, orderData.Id);
			List<OrderPaymentData> orderPaymentData = GetOrderPaymentList(criteria);
			if (orderPaymentData.Count == 1 && orderPaymentData[0].CapturedOn == System.DateTime.MinValue)
			{
				orderPaymentData[0].CapturedOn = System.DateTime.UtcNow;
				orderPaymentData[0].TransactionId = transactionId;
				FulfillmentDal.UpdateOrderPayment(orderPaymentData[0]);
			}
			else
			{
				OrderPaymentData recurringPayment = new OrderPaymentData();
				recurringPayment.OrderId = orderData.Id;
				recurringPayment.AuthorizedOn = System.DateTime.UtcNow;
				recurringPayment.CapturedOn = System.DateTime.UtcNow;
				recurringPayment.TransactionId = transactionId;
				recurringPayment.RecurringTransactionId = recurringTransactionId;
				recurringPayment.Currency = new CurrencyData();
				recurringPayment.Currency.Id = orderData.Currency.Id;
				recurringPayment.PaymentTotal = orderData.OrderTotal;
				recurringPayment.PaymentType = typeof(CreditCardPayment).ToString();
				recurringPayment.PaymentDate = System.DateTime.UtcNow;
				recurringPayment.Gateway = paymentGateway;

				FulfillmentDal.CreateOrderPayment(recurringPayment);
			}
		}

		/// <summary>
		/// Sets the Workflow ID of the given OrderID. This means that an order can be attached to a workflow, which would 
		/// then be used to trigger/run a workflow.
		/// </summary>
		/// <param name="orderId">Order ID to update</param>
		/// <param name="workflowId">WorkflowId to assign</param>
		public void SetOrderWorkflowId(long orderId, Guid workflowId)
		{
			try
			{
				FulfillmentDal.UpdateOrderWorkflowId(orderId, workflowId);
			}
			catch (Exception)
			{
				throw;
			}
		}

		/// <summary>
		/// Increases and Decreases stock levels based on the order lines.
		/// </summary>
		/// <param name="orderId"></param>
		public void ProcessOrderInventory(long orderId)
		{
			OrderData order = this.GetItem(orderId);
			ProcessOrderInventory(order);
		}

		/// <summary>
		/// Increases and Decreases stock levels based on the order lines.
		/// </summary>
		/// <param name="orderId"></param>
		private void ProcessOrderInventory(OrderData order)
		{
			ChangeOrderInventory(order, (inventoryManager, catalogId, quantity) => inventoryManager.DecreaseStockLevel(catalogId, quantity));
		}

		/// <summary>
		/// Applies a stock change to each order line whose catalog entry (the variant, for a variant
		/// line) has inventory management enabled.
		/// </summary>
		private static void ChangeOrderInventory(OrderData order, Action<IInventory, long, int> changeStockLevel)
		{
			IInventory inventoryManagerLocal = ObjectFactory.GetInventory();
			ICatalogEntry catalogEntryManagerLocal = ObjectFactory.GetCatalogEntry();
			foreach (OrderPartData partData in order.Parts)
			{
				foreach (OrderLineData lineData in partData.Lines)
				{
					long catalogId = 0;
					if (lineData.ItemType == EkEnumeration.CatalogEntryType.Variant)
					{
						catalogId = lineData.VariantId;
					}
					else
					{
						catalogId = lineData.ProductId;
					}

					if (!catalogEntryManagerLocal.IsInventoryManagementDisabled(catalogId))
					{
						changeStockLevel(inventoryManagerLocal, catalogId, lineData.Quantity);
					}
				}
			}
		}

		/// <summary>
		/// Rollsback all the inventory for a given Order.
		///
		/// USE WITH CAUTION!  Never run more than once on the same order!
		/// Inventory will get off if you increase on accident.
		/// </summary>
		/// <param name="orderId"></param>
		public void RollbackOrderInventory(long orderId)
		{
			OrderData order = GetItem(orderId);

			ChangeOrderInventory(order, (inventoryManager, catalogId, quantity) => inventoryManager.IncreaseStockLevel(catalogId, quantity));
		}

		public void DeleteOrder(long orderId)
		{
			try
			{
				if (orderId > 0 && (IsCommerceAdmin() || IsAdmin()))
				{
					this.FulfillmentDal.DeleteOrder(orderId);
					LogMessage("Order deleted", "CommerceOrder", orderId);
				}
				else
				{
					LogMessage("Deletion failed", "CommerceOrder", orderId);
				}
			}
			catch (Exception ex)
			{
				EkException.LogException(ex);
				throw;
			}
		}
		#endregion

		#region IOrder

		public OrderData Update(OrderData orderData)
		{
			Log.WriteStartMethod();
			try
			{
				return this.UpdateOrder(orderData);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}

		public void Delete(long orderId)
		{
			Log.WriteStartMethod();
			try
			{
				this.DeleteOrder(orderId);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}

		public void SetFraud(long orderId)
		{
			Log.WriteStartMethod();
			try
			{
				this.MarkAsFraud(orderId);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}

		public void SetHold(long orderId)
		{
			Log.WriteStartMethod();
			try
			{
				this.SetOrderToHold(orderId);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}

		public void SetStatus(long orderId, EkEnumeration.OrderStatus status)
		{
			Log.WriteStartMethod();
			try
			{
				this.SetOrderStatus(orderId, status);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}

		public EkEnumeration.OrderStatus GetStatus(long orderId)
		{
			Log.WriteStartMethod();
			try
			{
				return this.GetOrderStatus(orderId);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}

		public void ApplyCoupon(long orderId, long couponId)
		{
			Log.WriteStartMethod();
			try
			{
				this.CouponInstance.ApplyCouponToOrder(couponId, orderId);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}

		public List<OrderData> GetList(OrderCriteria criteria)
		{
			Log.WriteStartMethod();
			try
			{
				Criteria<OrderProperty> _criteria = criteria;
				return this.GetList(_criteria);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}

		public List<OrderPaymentData> GetOrderPaymentList(OrderPaymentCriteria criteria)
		{
			Log.WriteStartMethod();
			try
			{
				Criteria<OrderPaymentProperty> _criteria = criteria;
				return this.GetOrderPaymentList(_criteria);
			}
			finally
			{
				Log.WriteEndMethod();
			}
		}


		#endregion

		#endregion
} //end class
} //end namespace
