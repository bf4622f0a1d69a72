using System.Collections.Generic;
using System.Data.Common;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// The stored baskets (IBasketManager, which OrderManager asks ObjectFactory for): each call hands on
    /// to BasketDal for the request's site, as CmsBasket does for one basket.
    /// </summary>
    public class CmsBasketManager : IBasketManager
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
    }
}
