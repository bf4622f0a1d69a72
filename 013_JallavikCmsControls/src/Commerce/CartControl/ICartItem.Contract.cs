using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// I_cartItem interface.
    /// 
    /// Cart Item contract which is internal to the Commerce cart control.
    /// </summary>
    public interface ICartItem
    {
        /// <summary>
        /// Item quantity.
        /// </summary>
        int Count { get; set; }

        /// <summary>
        /// Cart item ID.
        /// </summary>
        long Id { get; set; }

        /// <summary>
        /// Cart items which are kit items.
        /// </summary>
        List<IKitItem> KitItems { get; }

        /// <summary>
        /// MSRP price.
        /// </summary>
        string ListPrice { get; set; }

        /// <summary>
        /// Cart item name.
        /// </summary>
        string Name { get; set; }

        /// <summary>
        /// Cart item name (There's some legacy stuff here.  The extended name alternative needs to be resolved.)
        /// </summary>
        string NameExtended { get; set; }

        /// <summary>
        /// Product ID.
        /// </summary>
        long ProductId { get; set; }

        /// <summary>
        /// Product Language.
        /// </summary>
        long ProductLanguage { get; set; }

        /// <summary>
        /// Quicklink.
        /// </summary>
        string Quicklink { get; set; }

        /// <summary>
        /// Sales price.
        /// </summary>
        string SalePrice { get; set; }

        /// <summary>
        /// SKU.
        /// </summary>
        string Sku { get; set; }

        /// <summary>
        /// Total price.
        /// </summary>
        string Total { get; set; }

        /// <summary>
        /// Catalog Entry Type.
        /// </summary>
        EkEnumeration.CatalogEntryType ProductType { get; set; }

        /// <summary>
        /// Cart item image (downsized).
        /// </summary>
        string Image { get; set; }

        /// <summary>
        /// Cart item image thumbnail.
        /// </summary>
        string ImageThumbnail { get; set; }

        /// <summary>
        /// Cart item media.
        /// </summary>
        MediaGalleryData Media { get; set; }
    }
}
