using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Orchestrates the calculations and determination of the kind of
    /// calculations required for each material in a basket.
    /// </summary>
    public class BasketCalculator : BasketCalculatorData
    {
        private EkRequestInformation _requestInformation;
        private IFulfillmentCalculator _couponCalculator;
        private IFulfillmentCalculator _taxCalculator;
        private IFulfillmentCalculator _shippingCalculator;
        /// <summary>
        /// Filled in on first access from the "BasketCalculator" strategy configuration, then
        /// reused for both the before and after events.
        /// </summary>
        List<BasketCalculatorStrategy> _strategyList;

        public BasketCalculator (Basket basket)
            : base(basket)
        { }

        public BasketCalculator (Basket basket, EkRequestInformation requestInformation)
            : base (basket)
        {
            _requestInformation = requestInformation;
        }

        /// <summary>
        /// EkRequestInformation passed to the calculator events.
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get { return _requestInformation; }
            set { _requestInformation= value; }
        }

        /// <summary>
        /// Lazy list of BasketCalculator strategies.
        /// </summary>
        protected List<BasketCalculatorStrategy> StrategyList
        {
            get
            {
                if (_strategyList == null)
                {
                    _strategyList = ObjectFactory.GetStrategyList<BasketCalculatorStrategy>("BasketCalculator");
                }

                return _strategyList;
            }
        }

        /// <summary>
        /// Calculator for coupons; defaults to the factory's coupon calculator when not set.
        /// </summary>
        public IFulfillmentCalculator CouponCalculator
        {
            get
            {
                // An unset calculator is not cached: every read asks the factory again, and it may
                // return a different instance each time. Assigning a value pins it.
                if (_couponCalculator == null)
                {
                    return (ObjectFactory.GetCouponCalculator());
                }
                else
                {
                    return _couponCalculator;
                }

            }
            set
            {
                _couponCalculator = value;
            }
        }

        /// <summary>
        /// Calculator for taxes; defaults to the factory's tax calculator when not set.
        /// </summary>
        public IFulfillmentCalculator TaxCalculator
        {
            get
            {
                if (_taxCalculator == null)
                {
                    return (ObjectFactory.GetTaxCalculator());
                }
                else
                {
                    return _taxCalculator;
                }

            }
            set
            {
                _taxCalculator = value;
            }
        }

        /// <summary>
        /// Calculator for shipping; defaults to the factory's shipping calculator when not set.
        /// </summary>
        public IFulfillmentCalculator ShippingCalculator
        {
            get
            {
                if (_shippingCalculator == null)
                {
                    return (ObjectFactory.GetShippingCalculator());
                }
                else
                {
                    return _shippingCalculator;
                }

            }
            set
            {
                _shippingCalculator = value;
            }
        }

        /// <summary>
        /// Calculates the current basket.
        /// </summary>
        /// <remarks>
        /// Calculators must invoke common calculations first before
        /// applying less common calculations.
        /// </remarks>
        public void Calculate ()
        {
            // Everything below reads Basket (its ids and addresses), so a missing basket is
            // rejected before any defaults or events run.
            if (Basket == null)
            {
                throw (new InvalidOperationException("Basket required before this method can be used."));
            }

            Initialize();
            // Addresses are defaulted before the before-event, so strategies and the tax and
            // shipping calculators all see ShipTo and ShipFrom already filled.
            DefaultBasketData();

            // Before event should return true to continue.
            if (!OnBeforeCalculate(this))
            {
                Log.WriteVerbose(
                    "BasketCalculator.OnBeforeCalculate returned false.  Exiting BasketCalculator.");
                return;
            }

            // Begin specialist driven calculations.
            
            // Coupons first so we can apply discount 
            // before applying taxes
            CouponCalculator.Calculate(this);
            // Order matters: coupons reduce the amounts that tax is computed on, and shipping runs
            // last over the result. For example, a 100 item with a 10 coupon is taxed on 90.
            TaxCalculator.Calculate(this);
            ShippingCalculator.Calculate(this);

            OnAfterCalculate(this);
        }

        /// <summary>
        /// Ensures the appropriate default values for ShipTo and ShipFrom are set.
        /// </summary>
        private void DefaultBasketData()
        {
            IAddress addressManager = ObjectFactory.GetAddress();

            // Assign ShipTo from BasketData?
            if (ShipTo == null)
            {
                // Lookup order for ShipTo: first the basket's stored shipping address, then the
                // customer's default shipping address. If neither is found, ShipTo stays null.
                ShipTo = addressManager.GetItem(Basket.ShippingAddressId);
                // Assign ShipTo from Customer
                if (ShipTo == null)
                {
                    // A null customer leaves ShipTo unset instead of throwing.
                    CustomerData customerData = ObjectFactory.GetCustomer().GetItem(Basket.UserId);
                    if (customerData != null)
                    {
                        ShipTo = addressManager.GetItem(customerData.ShippingAddressId);
                    }
                }
                // Assigned ShipTo, persist.
                if (ShipTo != null)
                {
                    // Writes the resolved address id back to the basket, so the next calculation
                    // finds it on the first lookup.
                    Basket.ShippingAddressId = ShipTo.Id;
                }
            }

            // Use the default warehouse address if there is no ShipFrom address
            if (ShipFrom == null)
            {
                // ShipFrom is only set when a default warehouse exists and has an address;
                // otherwise it stays null.
                WarehouseData warehouseData = ObjectFactory.GetWarehouse().GetDefaultWarehouse();
                if (warehouseData != null && warehouseData.Address != null)
                {
                    ShipFrom = warehouseData.Address;
                }
            }
        }

        #region Calculator Events

        protected bool OnBeforeCalculate(BasketCalculatorData basketData)
        {
            // Every strategy is always called, even after one has cancelled. They share one
            // event-args object, so a cancellation stays visible to the strategies that follow.
            bool cancel = false;
            CmsEventArgs eventArgs = new CmsEventArgs(basketData.Basket.Id, RequestInformation);
            foreach (BasketCalculatorStrategy basketCalculatorStrategy in StrategyList)
            {
                basketCalculatorStrategy.OnBeforeCalculate(basketData, eventArgs);
                if (eventArgs.IsCancelled)
                {
                    Log.WriteInfo(
                        "Basket Calculation cancelled: " + eventArgs.CancellationMessage);
                }
                // Cancellation is sticky: one cancelling strategy is enough to stop the whole
                // calculation.
                cancel = cancel || eventArgs.IsCancelled;
            }
            return (!cancel);
        }

        protected void OnAfterCalculate (BasketCalculatorData basketData)
        {
            CmsEventArgs eventArgs = new CmsEventArgs(basketData.Basket.Id, RequestInformation);
            // After-handlers cannot cancel. They run once all three calculators have finished, in
            // the same order as the strategy list.
            foreach (BasketCalculatorStrategy basketCalculatorStrategy in StrategyList)
            {
                basketCalculatorStrategy.OnAfterCalculate(basketData, eventArgs);
            }
        }

        #endregion
    }
}
