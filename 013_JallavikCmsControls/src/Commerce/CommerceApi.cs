using System.Collections.Generic;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce
{
    // The commerce API facades that the controls call. Each is a CommonApi (the request's site, user,
    // language and preview) and hands every call on to 007's business object of the same job, created
    // for the facade's request information.

    /// <summary>The shopper's baskets.</summary>
    public class BasketApi : CommonApi
    {
        private CmsBasketManager Manager { get { return new CmsBasketManager(RequestInformationRef); } }

        public Basket GetItem(long basketId) { return Manager.GetBasket(basketId); }
        public Basket GetDefaultBasket(long userId) { return Manager.GetDefaultBasketForUser(userId); }
        public Basket GetDefaultBasket(string shopperId) { return Manager.GetDefaultBasketForVisitor(shopperId); }
        public List<Basket> GetList(long userId) { return Manager.GetList(userId); }
        public void SetDefaultBasket(long basketId, long userId) { Manager.MakeDefaultBasket(userId, basketId); }
        public void Empty(long basketId) { Manager.EmptyBasket(basketId); }
        public void Delete(long basketId) { Manager.DeleteBasket(basketId); }

        /// <summary>
        /// The stored basket with its coupons, taxes and shipping worked out.
        /// </summary>
        public BasketCalculator CalculateBasket(long basketId)
        {
            BasketCalculator calculator = new BasketCalculator(GetItem(basketId), RequestInformationRef);
            calculator.Calculate();
            return calculator;
        }
    }

    /// <summary>Coupons of a basket.</summary>
    public class CouponApi : CommonApi
    {
        private Coupon Manager { get { return new Coupon(RequestInformationRef); } }

        public long GetCouponId(string couponCode) { return Manager.GetCouponId(couponCode); }
        public List<CouponData> GetCouponsAppliedToBasket(long basketId) { return Manager.GetCouponsAppliedToBasket(basketId); }
        public void RemoveCouponFromBasket(long couponId, long basketId) { Manager.RemoveCouponFromBasket(couponId, basketId); }

        /// <summary>
        /// The basket's totals after its coupons (the coupon calculator of the site's factory); no taxes
        /// or shipping.
        /// </summary>
        public BasketCalculatorData CalculateBasketCoupons(Basket basket)
        {
            BasketCalculatorData data = new BasketCalculatorData(basket);
            ObjectFactory.GetCouponCalculator().Calculate(data);
            return data;
        }
    }

    /// <summary>Orders: placing, reading and checking stock.</summary>
    public class OrderApi : CommonApi
    {
        private OrderManager Manager { get { return new OrderManager(RequestInformationRef); } }

        public OrderData GetItem(long orderId) { return Manager.GetItem(orderId); }
        public OrderData GetItem(long orderId, string email) { return Manager.GetItem(orderId, email); }
        public ValidationResults ValidateOrderInventory(BasketData basket) { return Manager.ValidateOrderInventory(basket); }

        public OrderData PlaceOrder(long basketId, long customerId, long billingAddressId, long shippingAddressId, long shippingMethodId, PaymentMethod orderPayment, string specialInstructions, string httpHost)
        {
            return Manager.PlaceOrder(basketId, customerId, billingAddressId, shippingAddressId, shippingMethodId, orderPayment, specialInstructions, httpHost);
        }
    }

    /// <summary>Customers' addresses.</summary>
    public class AddressApi : CommonApi
    {
        private Address Manager { get { return new Address(RequestInformationRef); } }

        /// <summary>Adds the address to the customer and answers its new id.</summary>
        public long Add(AddressData addressData, long customerId) { return Manager.Add(addressData, customerId).Id; }
        public AddressData Update(AddressData addressData) { return Manager.Update(addressData); }
        public void Delete(long addressId) { Manager.Delete(addressId); }
        public AddressData GetItem(long addressId) { return Manager.GetItem(addressId); }

        /// <summary>All addresses of the customer.</summary>
        public List<AddressData> GetList(long customerId) { return Manager.GetList(customerId, new PagingInfo(int.MaxValue)); }
    }

    /// <summary>Customers.</summary>
    public class CustomerApi : CommonApi
    {
        private Customer Manager { get { return new Customer(RequestInformationRef); } }

        public CustomerData GetItem(long customerId) { return Manager.GetItem(customerId); }
        public CustomerData Update(CustomerData customerData) { return Manager.Update(customerData); }
        public void ChangeBillingAddress(long customerId, long addressId) { Manager.ChangeBillingAddress(customerId, addressId); }
        public void ChangeShippingAddress(long customerId, long addressId) { Manager.ChangeShippingAddress(customerId, addressId); }

        public CustomerData Add(CustomerData customerData, AddressData billingAddress) { return Manager.Add(customerData, billingAddress); }
        public CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress) { return Manager.Add(customerData, billingAddress, shippingAddress); }

        public CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress, bool isGuestCheckout)
        {
            return Manager.Add(customerData, billingAddress, shippingAddress, isGuestCheckout);
        }
    }

    /// <summary>Countries.</summary>
    public class CountryApi : CommonApi
    {
        private Country Manager { get { return new Country(RequestInformationRef); } }

        public CountryData GetItem(int countryId) { return Manager.GetItem(countryId); }
        public List<CountryData> GetList(Criteria<CountryProperty> criteria) { return Manager.GetList(criteria); }
    }

    /// <summary>Regions of countries.</summary>
    public class RegionApi : CommonApi
    {
        private Region Manager { get { return new Region(RequestInformationRef); } }

        public RegionData GetItem(long regionId) { return Manager.GetItem(regionId); }
        public List<RegionData> GetList(Criteria<RegionProperty> criteria) { return Manager.GetList(criteria); }
    }

    /// <summary>Credit card types.</summary>
    public class CreditCardApi : CommonApi
    {
        public List<CreditCardTypeData> GetAcceptedCreditCardList() { return new CreditCardType(RequestInformationRef).GetAcceptedCreditCardList(); }
    }

    /// <summary>Stock of catalog entries.</summary>
    public class InventoryApi : CommonApi
    {
        public InventoryData GetInventory(long entryId) { return new CmsInventory(RequestInformationRef).GetInventory(entryId); }
    }

    /// <summary>Exchange rates.</summary>
    public class ExchangeRateApi : CommonApi
    {
        /// <summary>
        /// A price of the site's default currency in the given currency, at the current rate; unchanged
        /// where no rate is stored.
        /// </summary>
        public decimal ConvertPrice(decimal price, int currencyId)
        {
            int defaultCurrencyId = RequestInformationRef.CommerceSettings.DefaultCurrencyId;
            if (currencyId == defaultCurrencyId)
            {
                return price;
            }
            ExchangeRateData rate = new ExchangeRate(RequestInformationRef).GetCurrentExchangeRate(defaultCurrencyId, currencyId);
            return rate == null ? price : rate.ConvertPrice(price);
        }
    }
}
