using System;
using System.Collections.Generic;
using System.Configuration.Provider;
using System.Diagnostics;
using Jallavik.Cms.Common;
using Jallavik.Cms.Tests;
using Xunit;

namespace Jallavik.Cms.Commerce.Tests
{
    /// <summary>
    /// The site's carrier (the shipmentProvider section) and fulfilment provider (the Fulfillment
    /// section), as 029's Web.config configures them; the request information and the shipping
    /// methods (SQL Server) are the tests' ones.
    /// </summary>
    public class SiteCarrierAndFulfillmentTests
    {
        private static readonly Lazy<CommerceSiteProbe> Site = new Lazy<CommerceSiteProbe>(() => SiteDomain.Start<CommerceSiteProbe>(
            "Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory", typeof(TestRequestInfo).AssemblyQualifiedName,
            "Jallavik.Cms.Commerce.ShippingMethod, Jallavik.Cms.Commerce", typeof(TestShippingMethods).AssemblyQualifiedName));

        /// <summary>Two parcels of 3 lb by "Ground" (id 7), whose tariff in Web.config is 5.00 a parcel and 0.50 a pound.</summary>
        [Fact]
        public void TheShippingCostOfABasketIsRatedFromItsWeight()
        {
            Assert.Equal("8.00 Ground", Site.Value.ShippingCost(7, 3, 2));
        }

        /// <summary>A shipping method the shipping table does not have is not rated.</summary>
        [Fact]
        public void AnUnknownShippingMethodCostsNothing()
        {
            Assert.Equal("0.00 ", Site.Value.ShippingCost(9, 3, 2));
        }

        /// <summary>An order shipped is raised on the order's workflow by the "Workflow" provider.</summary>
        [Fact]
        public void AShippedOrderIsRaisedOnItsWorkflow()
        {
            var workflow = Guid.NewGuid();

            string[] traced = Site.Value.Shipped(12, workflow, "Workflow");

            Assert.Contains("No workflow runtime: event RaiseOrderShippedEvent for order 12 (workflow " + workflow + ") not raised.", traced);
        }

        /// <summary>A default fulfilment provider that the section does not name is refused.</summary>
        [Fact]
        public void AnUnknownFulfilmentProviderIsRefused()
        {
            Assert.Equal(new[] { typeof(ProviderException).FullName }, Site.Value.Shipped(12, Guid.Empty, "Courier"));
        }

        /// <summary>The fulfilment provider handed out is the one the section configures, under its name.</summary>
        [Fact]
        public void TheFulfilmentProviderHandedOutKeepsItsConfiguredName()
        {
            Assert.Equal("Workflow", Site.Value.FulfilmentProviderName());
        }
    }

    public class CommerceSiteProbe : SiteProbe
    {
        /// <summary>The shipping cost and the rated methods of a basket of one item of the given weight (lb) and quantity.</summary>
        public string ShippingCost(long shippingMethodId, float pounds, int quantity)
        {
            var basket = new CmsBasket(TestRequestInfo.Request()) { Id = 3, ShippingMethodId = shippingMethodId };
            basket.Items.Add(new BasketItem
            {
                Id = 1, ProductId = 1, SalePrice = 20.00M, Quantity = quantity, ProductType = EkEnumeration.CatalogEntryType.Product,
                Weight = new Weight(WeightUnit.Pounds, pounds), Dimensions = new Dimensions(LinearUnit.Inches, 10, 8, 4)
            });
            var data = new BasketCalculatorData(basket) { ShipTo = new AddressData { Id = 11, PostalCode = "02110" }, ShipFrom = new AddressData { Id = 12, PostalCode = "10001" } };

            ObjectFactory.GetShippingCalculator().Calculate(data);

            return data.TotalShippingCost.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture) + " " + string.Join(",", data.ShippingRates.ConvertAll(rate => rate.Name));
        }

        /// <summary>The name of the fulfilment provider that the fulfilment manager hands out.</summary>
        public string FulfilmentProviderName()
        {
            return FulfillmentProviderManager.Provider.Name;
        }

        /// <summary>What the trace shows when an order is shipped through the fulfilment manager, or the exception's type.</summary>
        public string[] Shipped(long orderId, Guid workflowId, string defaultProvider)
        {
            var trace = new RecordingListener();
            Trace.Listeners.Add(trace);
            string configured = FulfillmentProviderManager.DefaultProviderName;
            FulfillmentProviderManager.DefaultProviderName = defaultProvider;
            try
            {
                new FulfillmentManager().OnOrderShipped(new OrderData { Id = orderId, WorkflowId = workflowId });
                return trace.Lines.ToArray();
            }
            catch (Exception ex)
            {
                return new[] { ex.GetType().FullName };
            }
            finally
            {
                FulfillmentProviderManager.DefaultProviderName = configured;
                Trace.Listeners.Remove(trace);
            }
        }

        private class RecordingListener : TraceListener
        {
            public readonly List<string> Lines = new List<string>();

            public override void Write(string message) { Lines.Add(message); }

            public override void WriteLine(string message) { Lines.Add(message); }
        }
    }
}
