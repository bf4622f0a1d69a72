/*
 * Runs in a fixed order: early exits when nothing tangible is shipped, there is no ship-to address
 * or every tangible item ships free, then the before-strategies, one rate request for the basket's
 * own method, tax on that cost, and the after-strategies. Results go onto the BasketCalculatorData
 * passed in; any exit leaves the after-strategies unrun.
 */
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce.Shipment.Provider;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Calculates the shipping part of a basket (ObjectFactory.GetShippingCalculator): the
    /// configured shipment provider rates the basket's tangible items that no shipping coupon
    /// made free (their weight summed, their parcels stacked) from the ship-from to the
    /// ship-to address; the rate of the basket's shipping method is the shipping cost, taxed at
    /// the highest rate the tax calculator gave those items when the commerce settings apply
    /// taxes to shipping.
    /// </summary>
    public class ShippingCalculator : IShippingCalculator
    {
        private EkRequestInformation _requestInfo;

        protected List<ShippingCalculatorStrategy> StrategyList
        {
            get
            {
                // The list is fetched from ObjectFactory on each access, so Calculate asks for it
                // once per strategy pass.
                return ObjectFactory.GetStrategyList<ShippingCalculatorStrategy>("ShippingCalculator");
            }
        }

        protected EkRequestInformation RequestInformation
        {
            get
            {
                if (_requestInfo == null)
                {
                    _requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                }
                return _requestInfo;
            }
        }

        public void Calculate(BasketCalculatorData basketData)
        {
            List<AdjustedBasketItem> tangibleItems = basketData.AdjustedItems.Where(item => item.IsTangible).ToList();
            // Here every shipping value is left untouched and no strategy runs.
            if (tangibleItems.Count == 0 || basketData.ShipTo == null)
            {
                Log.WriteInfo("No shipping is calculated for basket " + basketData.Basket.Id + ": nothing to ship or no ship to address.");
                return;
            }

            List<AdjustedBasketItem> chargedItems = tangibleItems.Where(item => !item.HasFreeShipping).ToList();
            if (chargedItems.Count == 0)
            {
                // Free shipping is set only when no tangible item lacks HasFreeShipping; cost and
                // taxes are then left alone.
                basketData.HasFreeShipping = true;
                return;
            }

            // A basket whose shipping method id is 0 or less still goes through the strategies but
            // gets no rate.
            ShippingMethodData shippingMethod = basketData.Basket.ShippingMethodId > 0
                ? ObjectFactory.GetShippingMethod().GetItem(basketData.Basket.ShippingMethodId)
                : null;

            // All before-strategies share this one args object, so any of them can cancel; the
            // loop does not stop at a cancellation, so later strategies still run.
            CmsEventArgs eventArgs = new CmsEventArgs(basketData.Basket.Id, RequestInformation);
            foreach (ShippingCalculatorStrategy strategy in StrategyList)
            {
                strategy.OnBeforeCalculate(basketData, shippingMethod, eventArgs);
            }
            if (eventArgs.IsCancelled)
            {
                Log.WriteInfo("Shipping Calculation cancelled: " + eventArgs.CancellationMessage);
                return;
            }

            if (shippingMethod != null)
            {
                // Only the basket's own method is asked for, with the weight and size of the
                // charged items alone; every rate returned is added to ShippingRates.
                List<ShippingOptionData> rates = ShipmentProviderManager.Provider.GetRates(
                    new List<ShippingMethodData> { shippingMethod }, basketData.ShipFrom, basketData.ShipTo, TotalWeight(chargedItems), StackedDimensions(chargedItems));
                basketData.ShippingRates.AddRange(rates);
                ShippingOptionData rate = rates.Find(match => match.Id == shippingMethod.Id);
                // When no returned rate carries the method's Id, TotalShippingCost keeps its
                // earlier value.
                if (rate != null)
                {
                    basketData.TotalShippingCost = rate.ShippingFee;
                }
            }

            if (RequestInformation.CommerceSettings.ApplyTaxestoShipping && basketData.TotalShippingCost > 0)
            {
                // Rate is used as a fraction: a cost of 10 with item rates 0.05 and 0.08 gives
                // taxes of 0.8; items without a rate are skipped, and none at all gives 0.
                decimal taxRate = chargedItems.Where(item => item.ApplicableTaxRate != null).Select(item => item.ApplicableTaxRate.Rate).DefaultIfEmpty(0).Max();
                basketData.TotalShippingTaxes = basketData.TotalShippingCost * taxRate;
            }

            foreach (ShippingCalculatorStrategy strategy in StrategyList)
            {
                // Each after-strategy gets a fresh args object whose cancellation is never read.
                strategy.OnAfterCalculate(basketData, new CmsEventArgs(basketData.Basket.Id, RequestInformation));
            }
        }

        /// <summary>The items' weight times their quantities, in the first item's unit.</summary>
        private static Weight TotalWeight(List<AdjustedBasketItem> items)
        {
            // With no weighted item, FirstOrDefault yields the enum's zero value and the total
            // stays 0.
            WeightUnit unit = items.Select(item => item.Weight).Where(weight => weight != null).Select(weight => weight.Units).FirstOrDefault();
            Weight total = new Weight(unit, 0);
            foreach (AdjustedBasketItem item in items.Where(item => item.Weight != null))
            {
                // Example: 1.5 with quantity 2 plus 0.5 (after conversion) with quantity 1 gives
                // 3.5.
                total.Amount += item.Weight.ConvertUnits(unit).Amount * item.Quantity;
            }
            return total;
        }

        /// <summary>The items' parcels stacked: the longest and widest of them, and their heights times their quantities added.</summary>
        private static Dimensions StackedDimensions(List<AdjustedBasketItem> items)
        {
            LinearUnit unit = items.Select(item => item.Dimensions).Where(size => size != null).Select(size => size.Units).FirstOrDefault();
            Dimensions total = new Dimensions(unit, 0, 0, 0);
            foreach (AdjustedBasketItem item in items.Where(item => item.Dimensions != null))
            {
                Dimensions size = item.Dimensions.ConvertUnits(unit);
                total.Length = System.Math.Max(total.Length, size.Length);
                total.Width = System.Math.Max(total.Width, size.Width);
                // Example: 30 by 20 by 10 with quantity 2 and 40 by 15 by 5 with quantity 1 give
                // length 40, width 20, height 25.
                total.Height += size.Height * item.Quantity;
            }
            return total;
        }
    }
}
