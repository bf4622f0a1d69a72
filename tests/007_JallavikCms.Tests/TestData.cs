/*
 * Stands in for the commerce data layer and a carrier's rating service so the shop code runs
 * without a database. The data-layer doubles return fixed data for the few methods the tests reach
 * and throw NotSupportedException from their other methods, so a test that wanders onto an
 * unplanned path fails at once. The request provider builds the shop's request. The tax class and
 * tax rate doubles agree on class id 1, and the shipping method double knows one method, id 7. The
 * coupon list is static and so is shared by every coupon double.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Jallavik.Cms.Commerce.Shipment.Provider;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce.Tests
{
    /// <summary>The request of the tests: a shop in US dollars whose database (none runs here) is not reached.</summary>
    public class TestRequestInfo : IRequestInfoProvider
    {
        /// <summary>
        /// Each call builds a new request, so a setting one test changes does not reach the next.
        /// The connection string names port 1 on the local host with a one-second connect timeout,
        /// so a connection attempt gives up after a second.
        /// </summary>
        public static EkRequestInformation Request()
        {
            // The application path is set so that messages are looked up beside the tests (none are there)
            // without starting the ASP.NET runtime.
            var request = new EkRequestInformation { SitePath = "/", PhysicalAppPath = AppDomain.CurrentDomain.BaseDirectory, ConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=1" };
            request.CommerceSettings.CurrencyId = 840;
            request.CommerceSettings.CurrencyCultureCode = "en-US";
            request.CommerceSettings.ApplyTaxestoShipping = true;
            return request;
        }

        /// <summary>
        /// Each caller gets its own request from Request(), never a shared one.
        /// </summary>
        public EkRequestInformation GetRequestInformation() { return Request(); }
    }

    /// <summary>The coupons of the tests' baskets, in place of the coupon tables.</summary>
    public class TestCoupons : ICoupon
    {
        /// <summary>
        /// Static, so every TestCoupons instance and every test in the application domain share it;
        /// coupons a test adds stay for later tests unless removed.
        /// </summary>
        public static readonly List<CouponData> Applied = new List<CouponData>();

        public EkRequestInformation RequestInformation { get; set; }
        /// <summary>
        /// Returns a copy of the list, so a caller that adds or removes entries leaves Applied as
        /// it was; the CouponData objects are still the same ones.
        /// </summary>
        public List<CouponData> GetCouponsAppliedToBasket(long basketId) { return new List<CouponData>(Applied); }
        /// <summary>
        /// True only for a coupon in Applied that has that id and is active; with Applied empty,
        /// every id is invalid.
        /// </summary>
        public bool ValidateCoupon(long couponId) { return Applied.Exists(coupon => coupon.Id == couponId && coupon.IsActive); }
        /// <summary>
        /// The remaining members throw, so code that adds, edits or looks up coupons in other ways
        /// fails in the test instead of getting invented data.
        /// </summary>
        public CouponData Add(CouponData couponData) { throw new NotSupportedException(); }
        public void Delete(long couponId) { throw new NotSupportedException(); }
        public void Deactivate(long couponId) { throw new NotSupportedException(); }
        public CouponData Update(CouponData couponData) { throw new NotSupportedException(); }
        public void AddCouponToObject(CouponEntryData couponEntryData) { throw new NotSupportedException(); }
        public bool ValidateCoupon(long couponId, long productId) { throw new NotSupportedException(); }
        public CouponData GetItem(long couponId) { throw new NotSupportedException(); }
        public List<CouponData> GetList(Criteria<CouponProperty> criteria) { throw new NotSupportedException(); }
        public List<ProductCouponEntryData> GetProductList(Criteria<CouponEntryProperty> criteria) { throw new NotSupportedException(); }
        public List<CouponEntryData> GetCatalogList(Criteria<CouponEntryProperty> criteria) { throw new NotSupportedException(); }
        public List<CouponEntryData> GetTaxonomyList(Criteria<CouponEntryProperty> criteria) { throw new NotSupportedException(); }
        public void DeleteCouponApplications(long couponId, IEnumerable<long> exclusionIdList, EkEnumeration.CMSObjectTypes objectType) { throw new NotSupportedException(); }
        public void SaveCouponApplications(long couponId, List<CouponEntryData> couponEntryList) { throw new NotSupportedException(); }
        public long GetCouponId(string couponCode) { throw new NotSupportedException(); }
        public void ApplyCouponToBasket(long couponId, long basketId) { throw new NotSupportedException(); }
        public void ApplyCouponToOrder(long couponId, long orderId) { throw new NotSupportedException(); }
        public void ApplyCouponToOrder(long couponId, long orderId, IDbTransaction transaction) { throw new NotSupportedException(); }
        public bool IsCouponAppliedToObject(long couponId, long objectId, EkEnumeration.CMSObjectTypes objectType) { throw new NotSupportedException(); }
        public void RemoveCouponFromBasket(long couponId, long basketId, IDbTransaction transaction) { throw new NotSupportedException(); }
        public bool IsCouponUsedForOrder(long couponId) { throw new NotSupportedException(); }
        public bool IsCouponUsedForBasket(long couponId) { throw new NotSupportedException(); }
        public bool IsCouponApplicabletoSubscriptions(long couponId) { throw new NotSupportedException(); }
    }

    /// <summary>One tax class, "Goods" (id 1), in place of the tax class table.</summary>
    public class TestTaxClasses : ITaxClass
    {
        public EkRequestInformation RequestInformation { get; set; }
        /// <summary>
        /// Ignores the criteria and returns a new list holding only Goods (id 1), the class id the
        /// rate double uses.
        /// </summary>
        public List<TaxClassData> GetList(Criteria<TaxClassProperty> criteria) { return new List<TaxClassData> { new TaxClassData { Id = 1, Name = "Goods" } }; }
        public TaxClassData Add(TaxClassData taxClassData) { throw new NotSupportedException(); }
        public TaxClassData Update(TaxClassData taxClassData) { throw new NotSupportedException(); }
        public void Delete(long id) { throw new NotSupportedException(); }
        public bool IsUsed(long id) { throw new NotSupportedException(); }
        public TaxClassData GetItem(long id) { throw new NotSupportedException(); }
    }

    /// <summary>An 8% rate on goods, in place of the tax rate tables.</summary>
    public class TestTaxRates : ITaxRate
    {
        public EkRequestInformation RequestInformation { get; set; }
        /// <summary>
        /// Ignores both addresses: every pair gets a new list with one 8% rate on tax class 1,
        /// matching TestTaxClasses. Other lookups, such as the rate for a single class, throw.
        /// </summary>
        public List<TaxRateData> GetApplicableTaxRateList(AddressData shipFromAddress, AddressData shipToAddress) { return new List<TaxRateData> { new TaxRateData { TaxClassId = 1, Rate = 0.08M } }; }
        public TaxRateData Add(TaxRateData taxRateData) { throw new NotSupportedException(); }
        public TaxRateData Update(TaxRateData taxRateData) { throw new NotSupportedException(); }
        public void Delete(long id) { throw new NotSupportedException(); }
        public void DeleteByRegion(long regionId) { throw new NotSupportedException(); }
        public void DeleteByCountry(int countryId) { throw new NotSupportedException(); }
        public TaxRateData GetItem(long taxTypeId, long typeItemId) { throw new NotSupportedException(); }
        public TaxRateData GetItem(long taxTypeId, long typeItemId, long taxClassId) { throw new NotSupportedException(); }
        public TaxRateData GetItem(long taxRateId) { throw new NotSupportedException(); }
        public List<TaxRateData> GetList(Criteria<TaxRateProperty> criteria) { throw new NotSupportedException(); }
        public List<TaxRateData> GetList(long taxTypeId, Criteria<TaxRateProperty> criteria) { throw new NotSupportedException(); }
        public TaxRateData GetApplicableTaxRate(AddressData shipFromAddress, AddressData shipToAddress, long taxClassId) { throw new NotSupportedException(); }
    }

    /// <summary>The shipping method "Ground" (id 7), in place of the shipping table.</summary>
    public class TestShippingMethods : IShippingMethod
    {
        public EkRequestInformation RequestInformation { get; set; }
        /// <summary>
        /// Only id 7 resolves; any other id gives null, and the tests expect a basket with such a
        /// method to cost 0.00 and have no rate names.
        /// </summary>
        public ShippingMethodData GetItem(long id) { return id == 7 ? new ShippingMethodData { Id = 7, Name = "Ground", IsActive = true } : null; }
        public ShippingMethodData Add(ShippingMethodData shippingMethod) { throw new NotSupportedException(); }
        public ShippingMethodData Update(ShippingMethodData shippingMethod) { throw new NotSupportedException(); }
        public void Delete(long id) { throw new NotSupportedException(); }
        public List<ShippingMethodData> GetList(Criteria<ShippingMethodProperty> criteria) { throw new NotSupportedException(); }
    }

    /// <summary>A carrier, in place of a carrier's rating service: 5.00 a parcel and 1.00 a pound for each method asked.</summary>
    public class TestCarrier : ShipmentProvider
    {
        public override List<string> GetServiceTypes() { return new List<string> { "Ground" }; }

        /// <summary>
        /// Ignores origin, destination and dimensions and prices each requested method from the
        /// weight alone: 5.00 plus 1.00 a pound, after the weight is converted to pounds. Example:
        /// 6 lb gives 5.00 + 6 = 11.00 for every method in expectedOptions; with no methods the
        /// list is empty.
        /// </summary>
        public override List<ShippingOptionData> GetRates(IEnumerable<ShippingMethodData> expectedOptions, AddressData origin, AddressData destination, Weight weight, Dimensions dimensions)
        {
            var rates = new List<ShippingOptionData>();
            foreach (ShippingMethodData method in expectedOptions)
            {
                // Id and name are copied from the method so that a rate can be matched to it; the
                // converted amount is cast to decimal, so fractional pounds keep their fraction.
                rates.Add(new ShippingOptionData { Id = method.Id, Name = method.Name, ShippingFee = 5.00M + (decimal)weight.ConvertUnits(WeightUnit.Pounds).Amount });
            }
            return rates;
        }

        /// <summary>
        /// The tracking id is appended to a fixed test address.
        /// </summary>
        public override string GetTrackingUrl(string trackingId) { return "https://carrier.invalid/track/" + trackingId; }
    }
}
