/*
 * Enumerates eleven tracked page kinds, from Home through Wishlist, ending with Other.
 */
namespace Jallavik.Cms.Controls.ProfileStore
{
    public enum TrackingType
    {
        Home,
        Product,
        Category,
        Basket,
        Checkout,
        Order,
        SearchResults,
        Brand,
        Attribute,
        Wishlist,
        Other
    }
}
