using System.Collections.Generic;
using System.Data.Common;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// The stored baskets (IBasketManager, which OrderManager asks ObjectFactory for, and
    /// IBasketManagerBase, the framework's BasketManager's): each call hands on to BasketDal for the
    /// request's site, as CmsBasket does for one basket (the basket data of IBasketManagerBase to
    /// BasketBaseDal); a basket's coupons are the site's ICoupon's.
    /// </summary>
    public class CmsBasketManager : IBasketManager, IBasketManagerBase
    {
        private EkRequestInformation _requestInformation;

        public CmsBasketManager() { }

        public CmsBasketManager(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }

        public EkRequestInformation RequestInformation
        {
            get { return _requestInformation ?? (_requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
            set { _requestInformation = value; }
        }

        private BasketDal Dal
        {
            get { return new BasketDal(RequestInformation); }
        }

        /// <summary>
        /// A new basket of the user, saved; an open basket becomes the user's default.
        /// </summary>
        public Basket CreateNewBasket(long userId, bool openBasket)
        {
            CmsBasket basket = new CmsBasket(RequestInformation);
            basket.UserId = userId;
            basket.IsDefault = openBasket;
            basket.SaveBasket();
            return basket;
        }

        public void EmptyBasket(long basketId) { Dal.EmptyBasket(basketId, null); }
        public void EmptyBasket(long basketId, DbTransaction transaction) { Dal.EmptyBasket(basketId, transaction); }
        public void DeleteBasket(long basketId) { Dal.DeleteBasket(basketId); }
        public void DeleteBasket(long basketId, DbTransaction transaction) { Dal.DeleteBasket(basketId, transaction); }
        public Basket GetBasket(long basketId) { return Dal.GetBasket(basketId, true); }

        /// <summary>
        /// A signed-in user's default basket, else the visitor's (by shopper id).
        /// </summary>
        public Basket GetDefaultBasket(long userId, string shopperId)
        {
            return userId > 0 ? GetDefaultBasketForUser(userId) : GetDefaultBasketForVisitor(shopperId);
        }

        public Basket GetDefaultBasket()
        {
            return GetDefaultBasketForUser(RequestInformation.UserId);
        }

        public Basket GetDefaultBasketForUser(long userId) { return Dal.GetDefaultBasket(userId); }
        public Basket GetDefaultBasketForVisitor(string shopperId) { return Dal.GetDefaultBasket(shopperId); }
        public List<Basket> GetList(long userId) { return Dal.GetBaskets(userId); }

        public List<Basket> GetList(long userId, bool excludeDefault)
        {
            return excludeDefault ? Dal.GetSavedBasketsOnly(userId) : Dal.GetBaskets(userId);
        }

        public void MakeDefaultBasket(long userId, long basketId) { Dal.MakeDefaultBasket(userId, basketId); }

        private BasketBaseDal BaseDal
        {
            get { return new BasketBaseDal(RequestInformation); }
        }

        /// <summary>
        /// Stores the basket's own fields (owner, name, default flag, shipping): a basket of id 0 is
        /// created, and takes its new id; another one is saved.
        /// </summary>
        public BasketData Add(BasketData basketData)
        {
            BaseDal.SaveBasket(basketData);
            return basketData;
        }

        public BasketData Update(BasketData basketData) { return Add(basketData); }
        public void Delete(long basketId) { BaseDal.DeleteBasket(basketId); }
        public void Empty(long basketId) { BaseDal.EmptyBasket(basketId, null); }
        public BasketData GetItem(long basketId) { return BaseDal.GetBasket(basketId, true); }
        public BasketData GetDefault() { return GetDefault(RequestInformation.UserId); }
        public BasketData GetDefault(long userId) { return BaseDal.GetDefaultBasket(userId); }
        public BasketData GetDefault(string shopperId) { return BaseDal.GetDefaultBasket(shopperId); }
        List<BasketData> IBasketManagerBase.GetList(long userId) { return BaseDal.GetBaskets(userId); }
        public void SetDefault(long basketId, long userId) { BaseDal.MakeDefaultBasket(userId, basketId); }
        public List<CouponData> GetAppliedCoupons(long basketId) { return ObjectFactory.GetCoupon(RequestInformation).GetCouponsAppliedToBasket(basketId); }
        public void ApplyCoupon(long basketId, long couponId) { ObjectFactory.GetCoupon(RequestInformation).ApplyCouponToBasket(couponId, basketId); }
        public void RemoveCoupon(long basketId, long couponId) { ObjectFactory.GetCoupon(RequestInformation).RemoveCouponFromBasket(couponId, basketId, null); }
    }
}
