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
            // The site's container names 041's EkSite as the API objects' site, and this coupon calculator.
            ObjectFactory.Register(typeof(Jallavik.Cms.Settings.ISite), typeof(Jallavik.Cms.Site.EkSite));
            ObjectFactory.Register(typeof(ICouponCalculator), typeof(TenOffCoupons));
            var basket = new CmsBasket(new EkRequestInformation()) { Id = 5 };
            basket.Items.Add(new BasketItem { Id = 1, ProductId = 1, SalePrice = 60.00M, Quantity = 1 });
            basket.Items.Add(new BasketItem { Id = 2, ProductId = 2, SalePrice = 20.00M, Quantity = 2 });

            var cart = new CartModel();

            // 60.00 + 2 x 20.00 less the coupons' 10.00; a basket not yet saved has no subtotal.
            Assert.Equal("$90.00", cart.GetCartSubtotal(basket));
            Assert.Equal(string.Empty, cart.GetCartSubtotal(new CmsBasket { Id = 0 }));
        }

        [Fact]
        public void CartCallbackResponseHoldsItsPartsInTheOrderAdded()
        {
            var response = new Jallavik.Cms.Controls.Commerce.Cart.ResponseManager();
            response.AddJson("{\"id\":7}");
            response.AddMarkup("#cart", "<b>2</b>");

            // Each part: its type letter, the selector's and the data's lengths in six columns, then both.
            Assert.Equal("j     0     8{\"id\":7}m     5     8#cart<b>2</b>", response.Get());
        }
    }
}
