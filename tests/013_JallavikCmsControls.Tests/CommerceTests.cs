using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls.Commerce.CartControl;
using Xunit;

namespace Jallavik.Cms.Controls.Tests
{
    /// <summary>The commerce controls' jobs that need no SQL Server.</summary>
    public class CommerceTests
    {
        /// <summary>The coupon calculator of the tests: takes 10.00 off every basket it is given.</summary>
        public class TenOffCoupons : ICouponCalculator
        {
            public void Calculate(BasketCalculatorData basketData) { basketData.TotalCouponDiscount = 10.00M; }
        }

        [Fact]
        public void CartSubtotalIsTheBasketTotalAfterItsCoupons()
        {
            ObjectFactory.Register(typeof(ICouponCalculator), typeof(TenOffCoupons));
            var basket = new CmsBasket(new EkRequestInformation()) { Id = 5 };
            basket.Items.Add(new BasketItem { Id = 1, ProductId = 1, SalePrice = 60.00M, Quantity = 1 });
            basket.Items.Add(new BasketItem { Id = 2, ProductId = 2, SalePrice = 20.00M, Quantity = 2 });

            var cart = new CartModel();

            // 60.00 + 2 x 20.00 less the coupons' 10.00; a basket not yet saved has no subtotal.
            Assert.Equal("$90.00", cart.GetCartSubtotal(basket));
            Assert.Equal(string.Empty, cart.GetCartSubtotal(new CmsBasket { Id = 0 }));
        }
    }
}
