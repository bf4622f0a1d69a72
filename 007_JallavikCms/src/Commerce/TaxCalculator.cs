using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents an object capable of calculating taxes in a given basket
    /// </summary>
    public class TaxCalculator : ITaxCalculator, IFulfillmentCalculator
    {
        /// <summary>
        /// Creates a new instance of the TaxCalculator class
        /// </summary>
        public TaxCalculator() { }
        #region Private variables
        /// <summary>
        /// Filled lazily from the request info provider on first access to RequestInformation.
        /// </summary>
        private EkRequestInformation _requestInfo = null;
        #endregion

        #region Properties
        /// <summary>
        /// A list of the currently installed TaxCalculatorStrategy objects
        /// </summary>
        protected List<Extensibility.Commerce.TaxCalculatorStrategy> StrategyList
        {
            get
            {
                // The strategy list is fetched again from the factory on every access, so the
                // before and after passes may each get a new list.
                return ObjectFactory.GetStrategyList<Extensibility.Commerce.TaxCalculatorStrategy>("TaxCalculator");
            }
        }
        /// <summary>
        /// The RequestInformation relevant to this tax calc run
        /// </summary>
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
        #endregion
        #region ITaxCalculator Members

        /// <summary>
        /// Calculates taxes on a specified basket.
        /// </summary>
        /// <param name="basketData">The basket to use in calculating taxes.</param>
        public void Calculate(BasketCalculatorData basketData)
        {
            // The shipping address is filled in before the null check, so a basket with no address
            // of its own can still be taxed using the customer's default address.
            DefaultBasketData(basketData);
            if (basketData.ShipTo == null)
            {
                Log.WriteInfo("No taxes can be calculated because there is no ship to address for basket " + basketData.Basket.Id);
                return;
            }

            // Strategies run only when a ship-to address exists; a cancelled run skips both the
            // calculation and OnAfterCalculate.
            if (!OnBeforeCalculate(basketData))
            {
                return;
            }

            ITaxClass oTaxClass = ObjectFactory.GetTaxClass();
            // The empty criteria load all tax classes, so each item's class name can be found
            // without a query per item.
            List<TaxClassData> taxClasses = oTaxClass.GetList(new Criteria<TaxClassProperty>());
            
            ITaxRate oTax = ObjectFactory.GetTax();
            List<TaxRateData> rates = oTax.GetApplicableTaxRateList(basketData.ShipFrom, basketData.ShipTo);
            Log.WriteInfo(string.Format("{0} rates found for zip {1}.", rates.Count, basketData.ShipTo.PostalCode));
            foreach (AdjustedBasketItem item in basketData.AdjustedItems)
            {
                TaxRateData rate = rates.Find(delegate(TaxRateData match)
                {
                    return match.TaxClassId == item.TaxClassId;
                });
                TaxClassData taxClass = taxClasses.Find(delegate(TaxClassData match)
                {
                    return match.Id == item.TaxClassId;
                });
                // When a rate exists, taxClass is assumed not to be null; a rate whose class is
                // missing from the list would make the log line throw.
                if (rate != null)
                {
                    Log.WriteInfo(string.Format("Applying {0} rate of {1} for item {2}.", taxClass.Name, rate.Rate, item.ProductSku));
                    item.ApplicableTaxRate = rate;
                    // The tax is the adjusted total times the rate, taken as a fraction. For
                    // example, 20.00 times 0.08 gives 1.60.
                    item.TaxesApplied = item.AdjustedTotal * rate.Rate;
                    // Subtotals are keyed by TaxClassData objects, so a match depends on how
                    // TaxClassData handles equality.
                    if (basketData.TaxClassSubtotals.ContainsKey(taxClass))
                    {
                        // Subtotals and the total are added to, not reset, so running Calculate
                        // twice on the same basket counts the tax twice.
                        basketData.TaxClassSubtotals[taxClass] += item.TaxesApplied;
                    }
                    else
                    {
                        basketData.TaxClassSubtotals.Add(taxClass, item.TaxesApplied);
                    }

                    basketData.TotalTaxes += item.TaxesApplied;

                }
                else
                {
                    if (taxClass != null)
                    {
                        Log.WriteInfo(string.Format("No rate for item {0} class {1} in {2}.", item.ProductSku, taxClass.Name, basketData.ShipTo.PostalCode));
                    }
                    else
                    {
                        Log.WriteInfo(string.Format("No rate for item {0} class {1} in {2}.", item.ProductSku, "", basketData.ShipTo.PostalCode));
                    }
                }
            }

            OnAfterCalculate(basketData);
        }

        private void DefaultBasketData(BasketCalculatorData basketData)
        {
            IAddress oAddress = ObjectFactory.GetAddress();
            if (basketData.ShipTo == null)
            {
                // The stored shipping address may have been deleted, in which case GetItem returns
                // null and the code falls back to the customer.
                basketData.ShipTo = oAddress.GetItem(basketData.Basket.ShippingAddressId);
                if (basketData.ShipTo == null)
                {
                    //The specified shipping address no longer exists, so the user's
                    //default address will be used if it exists.
                    ICustomer oCustomer = ObjectFactory.GetCustomer();
                    CustomerData customerData = oCustomer.GetItem(basketData.Basket.UserId);

                    if (customerData != null)
                    {
                        basketData.ShipTo = oAddress.GetItem(customerData.ShippingAddressId);
                    }
                }

                if (basketData.ShipTo != null)
                {
                    // The basket is pointed at whichever address was found, so the fallback is
                    // remembered on the basket.
                    basketData.Basket.ShippingAddressId = basketData.ShipTo.Id;
                }
            }
		}

        /// <summary>
        /// Calls all registered tax calculator strategies and allows them to execute operations before taxes are 
        /// calculated.
        /// </summary>
        /// <param name="basketData">The basket that will be used to calculate taxes.</param>
        /// <returns>False if any operation has canceled taxes from being calculated.</returns>
        protected bool OnBeforeCalculate(BasketCalculatorData basketData)
        {
            bool cancel = false;
            // One args object is shared by every strategy, so once a strategy cancels, IsCancelled
            // stays set for the strategies that run after it.
            Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs(basketData.Basket.Id, this.RequestInformation);

            // All strategies run even after one cancels; cancellation only decides the return
            // value.
            foreach (Extensibility.Commerce.TaxCalculatorStrategy strategy in this.StrategyList)
            {
                strategy.OnBeforeCalculate(basketData, args);

                if (args.IsCancelled)
                {
                    Log.WriteInfo("Tax Calculation cancelled: " + args.CancellationMessage);
                }
                // Cancellations are combined with OR, so any one strategy can stop the
                // calculation.
                cancel |= args.IsCancelled;
            }

            return !cancel;
        }

        /// <summary>
        /// Calls all registered tax calculator strategies and allows them to execute operations after taxes are 
        /// calculated.
        /// </summary>
        /// <param name="basketData">The basket that was used to calculate taxes.</param>
        protected void OnAfterCalculate(BasketCalculatorData basketData)
        {
            foreach (Extensibility.Commerce.TaxCalculatorStrategy strategy in this.StrategyList)
            {
                // Each after-strategy gets fresh args, so a cancel from an earlier strategy has no
                // effect on later ones.
                Extensibility.CmsEventArgs args = new Extensibility.CmsEventArgs(basketData.Basket.Id, this.RequestInformation);
                strategy.OnAfterCalculate(basketData, args);
            }
        }

        #endregion

    }
}
