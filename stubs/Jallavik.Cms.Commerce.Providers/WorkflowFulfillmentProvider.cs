// Stand-in for Jallavik.Cms.Commerce.Providers.dll's "Workflow" fulfilment provider, which hands the
// order events to the order workflow runtime (Jallavik.Workflow, itself a stand-in); see the README.
using Jallavik.Workflow.Runtime;

namespace Jallavik.Cms.Commerce.Providers
{
    /// <summary>
    /// The fulfilment provider named "Workflow": each order event is raised on the order's workflow
    /// (OrderData.WorkflowId) through the workflow runtime's WorkflowHandler, under the event names
    /// that OrderManager raises (RaiseOrderShippedEvent, ...).
    /// </summary>
    public class WorkflowFulfillmentProvider : FulfillmentProvider
    {
        public override void OnOrderReceived(OrderData orderData) { Raise(orderData, "RaiseOrderReceivedEvent"); }

        public override void OnOrderShipped(OrderData orderData) { Raise(orderData, "RaiseOrderShippedEvent"); }

        public override void OnOrderCancelled(OrderData orderData) { Raise(orderData, "RaiseOrderCancelledEvent"); }

        public override void OnOrderFraud(OrderData orderData) { Raise(orderData, "RaiseOrderFraudEvent"); }

        public override void OnOrderCaptured(OrderData orderData) { Raise(orderData, "RaiseOrderCapturedEvent"); }

        public override void OnOrderCompleted(OrderData orderData) { Raise(orderData, "RaiseOrderCompletedEvent"); }

        private void Raise(OrderData order, string eventName)
        {
            this.orderData = order;
            WorkflowHandler.RaiseEventOnWorkflow(order.WorkflowId, eventName, order.Id);
        }
    }
}
