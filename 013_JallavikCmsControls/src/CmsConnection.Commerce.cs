using System.Collections.Generic;
using System.Web;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Controls
{
    // The members of CmsConnection that the commerce controls call: each hands on to 007's business
    // object of the job (or the commerce facades over it), for the connection's request.
    public partial class CmsConnection
    {
        private EkRequestInformation CommerceRequest
        {
            get { return contentapi.RequestInformationRef; }
        }

        public List<CurrencyData> GetActiveCurrencyList()
        {
            return new Currency(CommerceRequest).GetActiveCurrencyList();
        }

        public EntryData LoadCatalogEntry(long entryId, int languageId, bool preview)
        {
            return new CatalogEntry(CommerceRequest).GetItemToShow(entryId, languageId, preview);
        }

        /// <summary>
        /// One page (pageIndex from 1) of the customer's orders, with the count of all of them and of the pages.
        /// </summary>
        public OrderData[] GetOrders(long customerId, int pageIndex, int pageSize, ref int totalOrders, ref int totalPages)
        {
            PagingInfo paging = new PagingInfo(pageSize, pageIndex);
            List<OrderData> orders = new OrderManager(CommerceRequest).GetCustomerOrderList(customerId, paging);
            totalOrders = paging.TotalRecords;
            totalPages = paging.TotalPages;
            return orders.ToArray();
        }

        public RecommendationItemData[] GetRecommendations(long entryId, int languageId, EkEnumeration.RecommendationType type, ref PagingInfo paging)
        {
            return new Jallavik.Cms.Commerce.Recommendation(CommerceRequest).GetList(entryId, languageId, type, ref paging).ToArray();
        }

        /// <summary>
        /// The recurrence (subscription) of each entry's price, by entry id and then currency id; entries
        /// without a recurring price are left out.
        /// </summary>
        public Dictionary<long, Dictionary<long, RecurrenceData>> GetEntryRecurrenceData(List<long> entryIds)
        {
            Dictionary<long, Dictionary<long, RecurrenceData>> result = new Dictionary<long, Dictionary<long, RecurrenceData>>();
            Pricing pricing = new Pricing(CommerceRequest);
            foreach (long entryId in entryIds)
            {
                PricingData prices = pricing.GetEntryPricing(entryId);
                if (prices == null || !prices.IsRecurringPrice || result.ContainsKey(entryId))
                {
                    continue;
                }
                Dictionary<long, RecurrenceData> byCurrency = new Dictionary<long, RecurrenceData>();
                foreach (CurrencyPricingData price in prices.CurrencyPricelist)
                {
                    byCurrency[price.CurrencyId] = prices.Recurrence;
                }
                result.Add(entryId, byCurrency);
            }
            return result;
        }

        /// <summary>
        /// The default basket of the signed-in user, else of the visitor.
        /// </summary>
        private Basket DefaultBasket
        {
            get
            {
                BasketApi baskets = new BasketApi();
                return baskets.UserId > 0
                    ? baskets.GetDefaultBasket(baskets.UserId)
                    : baskets.GetDefaultBasket(CommonApi.GetVisitorID(HttpContext.Current.Request, HttpContext.Current.Response));
            }
        }

        public void AddVariantToBasket(long productId, long variantId)
        {
            DefaultBasket.AddProductVariant(productId, variantId);
        }

        /// <summary>
        /// Adds the kit with the options chosen in itemList ("group-option" pairs, comma-separated) to the
        /// default basket; answers the basket item's id.
        /// </summary>
        public long AddConfig(long productId, string itemList)
        {
            return DefaultBasket.AddProduct(productId, KitConfig(0, itemList));
        }

        /// <summary>
        /// Changes the options of the kit in the basket item configId as AddConfig reads them.
        /// </summary>
        public long UpdateConfig(long productId, long configId, string itemList)
        {
            return DefaultBasket.UpdateKitConfiguration(productId, KitConfig(configId, itemList));
        }

        private static KitConfigData KitConfig(long basketItemId, string itemList)
        {
            KitConfigData config = new KitConfigData();
            config.BasketItemId = basketItemId;
            config.Groups = new List<OptionGroupData>();
            foreach (string pair in (itemList ?? string.Empty).Split(','))
            {
                string[] ids = pair.Split('-');
                long groupId = EkFunctions.ReadDbLong(ids[0], 0);
                if (groupId > 0 && ids.Length > 1)
                {
                    OptionGroupData group = new OptionGroupData();
                    group.Id = groupId;
                    group.Options.Add(new OptionGroupItemData(EkFunctions.ReadDbLong(ids[1], 0), groupId, "", 0.0M));
                    config.Groups.Add(group);
                }
            }
            return config;
        }
    }
}
