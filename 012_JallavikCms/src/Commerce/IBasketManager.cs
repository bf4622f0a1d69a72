/*
 * Creates, empties, deletes and finds baskets by basket id, user id or visitor shopper id. The
 * DbTransaction overloads let emptying and deletion run inside a transaction the caller already
 * holds.
 */
namespace Jallavik.Cms.Commerce
{
    using System.Data.Common;
    using System.Collections.Generic;

    public interface IBasketManager : ICmsObject
    {
        Basket CreateNewBasket(long userId, bool openBasket);
        void EmptyBasket(long basketId);
        void EmptyBasket(long basketId, DbTransaction transaction);
        void DeleteBasket(long basketId);
        void DeleteBasket(long basketId, DbTransaction transaction);
        Basket GetBasket(long basketId);

        Basket GetDefaultBasket(long userId, string shopperId);
        Basket GetDefaultBasket();

        Basket GetDefaultBasketForUser(long userId);
        Basket GetDefaultBasketForVisitor(string shopperId);
        List<Basket> GetList(long userId);
		/// <summary>
		/// Like GetList(userId), but can leave out the user's default basket.
		/// </summary>
		List<Basket> GetList(long userId, bool excludeDefault);
        void MakeDefaultBasket(long userId, long basketId);
    }
}
