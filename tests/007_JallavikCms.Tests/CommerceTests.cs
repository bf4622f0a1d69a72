/*
 * Checks commerce and common services through their public calls: a two-line basket's coupons,
 * taxes and shipping, the configured password rules, KPI period dates, card expiry, and the PDF
 * export of an order. Every basket test starts from the one basket Calculator builds, so each
 * expected figure derives from a 100.00 subtotal and 4 pounds. Coupons reach the calculator
 * through the static TestCoupons.Applied list, which Calculator refills before each basket. Dates
 * are taken from the current UTC date, so the expectations move with the day the tests run.
 */
using System;
using System.Linq;
using Jallavik.Cms.Commerce.KPI;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Export;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using UglyToad.PdfPig;
using Xunit;

// Mono's configuration system reads a section wrongly when two threads load sections at once, and the
// commerce provider managers load theirs on first use: the tests run one after another.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Jallavik.Cms.Commerce.Tests
{

    public class BasketCalculatorTests
    {
        /// <summary>
        /// Every line is a product of tax class 1 in the same 10 x 8 x 4 inch box. Only the id,
        /// price, quantity and pounds per unit vary.
        /// </summary>
        private static BasketItem Item(long id, decimal price, int quantity, float pounds)
        {
            return new BasketItem
            {
                Id = id, ProductId = id, ProductTitle = "Item " + id, ProductSku = "SKU" + id, SalePrice = price, Quantity = quantity, TaxClassId = 1,
                ProductType = EkEnumeration.CatalogEntryType.Product,
                Weight = new Weight(WeightUnit.Pounds, pounds), Dimensions = new Dimensions(LinearUnit.Inches, 10, 8, 4)
            };
        }

        private static BasketCalculator Calculator(params CouponData[] coupons)
        {
            // Cleared first, so coupons from an earlier test are not applied again.
            TestCoupons.Applied.Clear();
            TestCoupons.Applied.AddRange(coupons);
            var basket = new CmsBasket(TestRequestInfo.Request()) { Id = 3, ShippingMethodId = 7 };
            basket.Items.Add(Item(1, 60.00M, 1, 2));
            basket.Items.Add(Item(2, 20.00M, 2, 1));
            var calculator = new BasketCalculator(basket, TestRequestInfo.Request());
            // Ship-to and ship-from are set on every calculator, so shipping is priced unless a
            // test removes the method.
            calculator.ShipTo = new AddressData { Id = 11, PostalCode = "02110" };
            calculator.ShipFrom = new AddressData { Id = 12, PostalCode = "10001" };
            return calculator;
        }

        private static CouponData Coupon(long id, EkEnumeration.CouponDiscountType discountType, decimal value)
        {
            // Active, combinable basket coupons by default, so each test changes only the field it
            // is about.
            return new CouponData { Id = id, Code = "C" + id, CouponType = EkEnumeration.CouponType.Basket, DiscountType = discountType, DiscountValue = value, IsActive = true, IsCombinable = true, CurrencyId = 840 };
        }

        [Fact]
        public void TwoItemsWithACouponAreDiscountedTaxedAndShipped()
        {
            BasketCalculator calculator = Calculator(Coupon(21, EkEnumeration.CouponDiscountType.Percentage, 10));

            calculator.Calculate();

            // 60.00 + 2 x 20.00 = 100.00; 10% off is 10.00, shared 6.00 and 4.00 between the lines.
            Assert.Equal(10.00M, calculator.TotalCouponDiscount);
            Assert.Equal(new[] { 54.00M, 36.00M }, calculator.AdjustedItems.Select(item => item.AdjustedTotal));
            // 8% of the discounted 90.00.
            Assert.Equal(7.20M, calculator.TotalTaxes);
            // Ground: 5.00 a parcel and 1.00 a pound for 2 + 2 x 1 pounds; taxed at 8% as well.
            Assert.Equal(9.00M, calculator.TotalShippingCost);
            Assert.Equal(0.72M, calculator.TotalShippingTaxes);
            // 90.00 + 7.20 tax + 9.00 shipping + 0.72 shipping tax = 106.92.
            Assert.Equal(106.92M, calculator.BasketTotal);
        }

        [Fact]
        public void CouponsApplyOnlyWhenValidAndAboveTheirMinimum()
        {
            CouponData belowMinimum = Coupon(22, EkEnumeration.CouponDiscountType.FixedAmount, 15);
            belowMinimum.MinimumAmount = 150.00M;
            BasketCalculator calculator = Calculator(belowMinimum);
            calculator.Calculate();
            // The 15.00 never applies, because the basket's 100.00 is below the 150.00 minimum.
            Assert.Equal(0.00M, calculator.TotalCouponDiscount);

            CouponData inactive = Coupon(23, EkEnumeration.CouponDiscountType.FixedAmount, 15);
            inactive.IsActive = false;
            // Calculator builds a new basket and refills the coupon list, so each case starts
            // clean.
            calculator = Calculator(inactive);
            calculator.Calculate();
            Assert.Equal(0.00M, calculator.TotalCouponDiscount);

            // Two coupons of which one cannot be combined are refused together.
            CouponData alone = Coupon(24, EkEnumeration.CouponDiscountType.FixedAmount, 5);
            alone.IsCombinable = false;
            calculator = Calculator(alone, Coupon(25, EkEnumeration.CouponDiscountType.FixedAmount, 5));
            // The clash is refused by throwing, not by dropping one of the two coupons.
            Assert.Throws<CmsException>(() => calculator.Calculate());
        }

        [Fact]
        public void ShippingIsFreeWhenACouponFreesEveryTangibleItem()
        {
            // A shipping coupon's value of 0 plays no part: its effect is free shipping, not an
            // amount off.
            BasketCalculator calculator = Calculator(Coupon(26, EkEnumeration.CouponDiscountType.Shipping, 0));

            calculator.Calculate();

            Assert.True(calculator.HasFreeShipping);
            Assert.Equal(0.00M, calculator.TotalShippingCost);
            Assert.Equal(0.00M, calculator.TotalShippingTaxes);
            // Free shipping is not counted in the coupon discount on the items.
            Assert.Equal(0.00M, calculator.TotalCouponDiscount);
        }

        [Fact]
        public void AnAmountOffTheBasketIsSharedOverTheLinesByTheirCost()
        {
            // 15.00 off the 100.00 basket: 9.00 on the 60.00 line and 6.00 on the 40.00 line.
            BasketCalculator calculator = Calculator(Coupon(27, EkEnumeration.CouponDiscountType.FixedAmount, 15));
            calculator.Calculate();
            Assert.Equal(15.00M, calculator.TotalCouponDiscount);
            Assert.Equal(new[] { 51.00M, 34.00M }, calculator.AdjustedItems.Select(item => item.AdjustedTotal));

            // 2.00 off each of the three units is 6.00, shared 3.60 and 2.40; the coupon still reads 2.00.
            CouponData perUnit = Coupon(28, EkEnumeration.CouponDiscountType.FixedAmount, 2);
            perUnit.AppliesToQuantity = true;
            calculator = Calculator(perUnit);
            calculator.Calculate();
            Assert.Equal(6.00M, calculator.TotalCouponDiscount);
            Assert.Equal(new[] { 56.40M, 37.60M }, calculator.AdjustedItems.Select(item => item.AdjustedTotal));
            Assert.Equal(2.00M, perUnit.DiscountValue);
        }

        [Fact]
        public void NoShippingWithoutAShipToAddressOrAMethod()
        {
            BasketCalculator calculator = Calculator();
            // Rates are first worked out with method 7 set. The method is then cleared, and the
            // full Calculate must leave no cost and no rates, not the ones found before.
            calculator.ShippingCalculator.Calculate(new BasketCalculatorData(calculator.Basket));
            calculator.Basket.ShippingMethodId = 0;
            calculator.Calculate();

            Assert.Equal(0.00M, calculator.TotalShippingCost);
            Assert.Empty(calculator.ShippingRates);
        }
    }

    public class PasswordRuleTests
    {
        [Fact]
        public void APasswordThatBreaksTheRegexRuleIsRefused()
        {
            // The rules come from configuration through the factory.
            IPasswordValidation rules = ObjectFactory.GetPasswordValidation();

            // "lettersonly" has letters but no digit, so the configured pattern refuses it, with
            // the configured message.
            ValidationResults refused = rules.ValidateForMember("lettersonly");
            Assert.False(refused.IsValid);
            Assert.Equal("At least 8 characters, with a letter and a digit.", refused.First().Message);

            // "letters4ever" has twelve characters, including the digit 4, so it is accepted.
            Assert.True(rules.ValidateForMember("letters4ever").IsValid);
            Assert.False(rules.ValidateForMember(null).IsValid);
            // Two lookaheads, one for a digit and one for a letter, followed by eight or more
            // characters of any kind.
            Assert.Equal(@"^(?=.*\d)(?=.*[a-zA-Z]).{8,}$", rules.GetRegexForMember());
        }

        [Fact]
        public void RulesTheConfigurationLeavesOutTakeTheirDefaults()
        {
            IPasswordValidation rules = ObjectFactory.GetPasswordValidation();

            // No author rule is configured: eight characters of any kind.
            Assert.False(rules.ValidateForAuthor("short").IsValid);
            // "short" has 5 characters and "longenough" has 10, either side of the eight-character
            // default.
            Assert.True(rules.ValidateForAuthor("longenough").IsValid);
            Assert.True(rules.UserMustChangePasswordAtFirstLogon(EkEnumeration.UserTypes.AuthorType));
            Assert.False(rules.UserMustChangePasswordAtFirstLogon(EkEnumeration.UserTypes.MemberShipType));
            // With expiration off, no expiration is required, whatever value is passed.
            Assert.False(rules.PasswordExpirationEnabled());
            Assert.False(rules.RequiresPasswordExpiration(42));
        }
    }

    public class KpiPeriodTests
    {
        [Fact]
        public void AKpiPeriodHasItsStartAndEndDates()
        {
            var kpi = new KPIManager();
            // The expectations are built from the UTC date at midnight, not from the local time.
            DateTime today = DateTime.UtcNow.Date;

            Assert.Equal(today.AddDays(-1), kpi.GetStartDateForKPIPeriod(EkEnumeration.KPIPeriod.Yesterday));
            Assert.Equal(today, kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.Yesterday));

            // Last week runs from the Sunday before this week's Sunday to this week's Sunday.
            DateTime sunday = today.AddDays(-(int)today.DayOfWeek);
            // DayOfWeek counts Sunday as 0, so subtracting it lands on this week's Sunday: three
            // days back on a Wednesday, and today itself on a Sunday.
            Assert.Equal(sunday.AddDays(-7), kpi.GetStartDateForKPIPeriod(EkEnumeration.KPIPeriod.LastWeek));
            Assert.Equal(sunday, kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.LastWeek));

            // From the first of last month up to the first of this month. Run in January,
            // AddMonths(-1) crosses into December of the year before.
            Assert.Equal(new DateTime(today.Year, today.Month, 1).AddMonths(-1), kpi.GetStartDateForKPIPeriod(EkEnumeration.KPIPeriod.LastFullMonth));
            Assert.Equal(new DateTime(today.Year, today.Month, 1), kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.LastFullMonth));
        }

        [Fact]
        public void TheLastFullCalendarYearRunsFromJanuaryToJanuary()
        {
            var kpi = new KPIManager();
            int year = DateTime.UtcNow.Year;

            // The previous calendar year, ending as this year begins.
            Assert.Equal(new DateTime(year - 1, 1, 1), kpi.GetStartDateForKPIPeriod(EkEnumeration.KPIPeriod.LastFullCalendarYear));
            Assert.Equal(new DateTime(year, 1, 1), kpi.GetEndDateForKPIPeriod(EkEnumeration.KPIPeriod.LastFullCalendarYear));
        }
    }

    public class CreditCardTests
    {
        [Fact]
        public void ACardThatRunsUntilNextYearIsValidAndOneThatRanOutLastYearIsNot()
        {
            var cards = new CreditCardType(TestRequestInfo.Request());
            int year = DateTime.UtcNow.Year;

            // Expiry is set relative to the current year, so the card dated next March stays valid
            // and last March's stays expired on any day the tests run.
            Assert.True(cards.IsCardValid(new CreditCardPayment("4111111111111111", new CCExpirationDate(EkEnumeration.CCExpirationMonth.March, year + 1), "123"), true));
            Assert.False(cards.IsCardValid(new CreditCardPayment("4111111111111111", new CCExpirationDate(EkEnumeration.CCExpirationMonth.March, year - 1), "123"), true));
        }
    }

    public class OrderExportTests
    {
        private static OrderData Order()
        {
            var part = new OrderPartData { ShippingAddressId = 0 };
            // One part with one line: 2 x 12.50 = 25.00.
            part.Lines.Add(new OrderLineData { ProductTitle = "Blue (large) mug", Quantity = 2, PriceEach = 12.50M, PriceTotal = 25.00M, ItemType = EkEnumeration.CatalogEntryType.Product });
            // 25.00 subtotal + 2.00 tax + 9.00 shipping = 36.00.
            var order = new OrderData
            {
                Id = 1042, Customer = new CustomerData { Id = 77 }, DateCreated = new DateTime(2026, 3, 14), Status = EkEnumeration.OrderStatus.Shipped,
                Currency = new CurrencyData { CultureCode = "en-US" }, Subtotal = 25.00M, TaxTotal = 2.00M, ShippingTotal = 9.00M, OrderTotal = 36.00M
            };
            order.Parts.Add(part);
            return order;
        }

        [Fact]
        public void AnOrderExportedAsPdfOpensAsOne()
        {
            byte[] file = new ExportManager().ExportToFile(Order());

            using (PdfDocument pdf = PdfDocument.Open(file))
            {
                Assert.Equal(1, pdf.NumberOfPages);
                string text = string.Join(" ", pdf.GetPage(1).GetWords().Select(word => word.Text));
                Assert.Contains("1042", text);
                Assert.Contains("Blue (large) mug", text);
                // $36.00 is 36.00 in the en-US currency form, the culture that the order's
                // currency names.
                Assert.Contains("$36.00", text);
            }
        }

        [Fact]
        public void AnOrderWithoutAnIdGivesAnEmptyPageAndNoTextForm()
        {
            var provider = new PDFExportProvider();
            // An order with no id still exports to a one-page PDF, but one with no words on it.
            using (PdfDocument pdf = PdfDocument.Open(provider.ExportToFile(new OrderData())))
            {
                Assert.Equal(1, pdf.NumberOfPages);
                Assert.Empty(pdf.GetPage(1).GetWords());
            }
            // The same provider refuses to export a full order as a string.
            Assert.Throws<CmsException>(() => provider.ExportToString(Order()));
            // ExportToFile accepts any object and fails with a cast error when it is not an order.
            Assert.Throws<InvalidCastException>(() => provider.ExportToFile("not an order"));
        }
    }
}
