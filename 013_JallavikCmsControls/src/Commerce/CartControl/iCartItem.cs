/*
 * Data holders describing cart lines for display: CartItem carries one basket line and owns a list
 * of KitItem entries, one per kit option group. CartModel.Items builds one CartItem per basket
 * item. For variants it takes sku and prices from the variant. For configured kits it adds a
 * KitItem for each option group. Prices and totals arrive as currency-formatted strings, so no
 * arithmetic is done on them here. Setters store values without validation.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Controls.Commerce.CartControl
{
    /// <summary>
    /// Defines a cart item
    /// </summary>
    public class CartItem : ICartItem
    {
        #region Private Data
        /// <summary>
        /// Display text from FormatCurrency, not a numeric amount.
        /// </summary>
        string _listPrice = string.Empty;
        string _name = string.Empty;
        /// <summary>
        /// CartModel sets the variant title for variant items and an empty string otherwise.
        /// </summary>
        string _nameExtended = string.Empty;
        string _quicklink = string.Empty;
        string _salePrice = string.Empty;
        string _sku = string.Empty;
        string _total = string.Empty;
        string _image = string.Empty;
        string _imageThumbnail = string.Empty;
        /// <summary>
        /// Starts as a new MediaGalleryData rather than null, until the setter replaces it.
        /// </summary>
        private Jallavik.Cms.MediaGalleryData _media = new Jallavik.Cms.MediaGalleryData();

        /// <summary>
        /// Quantity of this line, copied from the basket item's Quantity.
        /// </summary>
        private int _count = 0;
        /// <summary>
        /// Basket item id, the id that Update and RemoveItem take, not the product id.
        /// </summary>
        private long _id = 0;
        /// <summary>
        /// Created in the constructor and never reassigned, since KitItems has no setter.
        /// </summary>
        private List<IKitItem> _kitItems;
        private long _productId = 0;
        private long _productLanguage = 0;
        /// <summary>
        /// Holds the enum's zero value until set.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.CatalogEntryType _productType;
        #endregion

        #region Constructors

        /// <summary>
        /// Creates the kit list up front, so KitItems is never null and callers can add to it
        /// directly.
        /// </summary>
        public CartItem()
        {
            _kitItems = new List<IKitItem>();
        }

        #endregion
        #region ICartItem Members

        public int Count
        {
            get
            {
                return _count;
            }
            set
            {
                this._count = value;
            }
        }

        public long Id
        {
            get
            {
                return this._id;
            }
            set
            {
                this._id = value;
            }
        }

        /// <summary>
        /// Returns the owned list itself, so items added through it stay on this CartItem.
        /// </summary>
        public List<IKitItem> KitItems
        {
            get
            {
                return this._kitItems;
            }
        }

        public string ListPrice
        {
            get
            {
                return this._listPrice;
            }
            set
            {
                this._listPrice = value;
            }
        }

        public string Name
        {
            get
            {
                return this._name;
            }
            set
            {
                this._name = value;
            }
        }

        public string NameExtended
        {
            get
            {
                return this._nameExtended;
            }
            set
            {
                this._nameExtended = value;
            }
        }

        /// <summary>
        /// Catalog product id. For variants it is the parent product, and the variant shows up only
        /// in Sku, prices and NameExtended.
        /// </summary>
        public long ProductId
        {
            get
            {
                return this._productId;
            }
            set
            {
                this._productId = value;
            }
        }

        public long ProductLanguage
        {
            get
            {
                return this._productLanguage;
            }
            set
            {
                this._productLanguage = value;
            }
        }

        public string Quicklink
        {
            get
            {
                return this._quicklink;
            }
            set
            {
                this._quicklink = value;
            }
        }

        public string SalePrice
        {
            get
            {
                return this._salePrice;
            }
            set
            {
                this._salePrice = value;
            }
        }

        public string Sku
        {
            get
            {
                return this._sku;
            }
            set
            {
                this._sku = value;
            }
        }

        /// <summary>
        /// Line total from the basket item's AdjustedTotal, formatted as currency.
        /// </summary>
        public string Total
        {
            get
            {
                return this._total;
            }
            set
            {
                this._total = value;
            }
        }

        /// <summary>
        /// product type
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.CatalogEntryType ProductType
        {
            get
            {
                return this._productType;
            }
            set
            {
                this._productType = value;
            }
        }

        public string Image
        {
            get
            {
                return this._image;
            }
            set
            {
                this._image = value;
            }
        }

        public string ImageThumbnail
        {
            get
            {
                return this._imageThumbnail;
            }
            set
            {
                this._imageThumbnail = value;
            }
        }

        public Jallavik.Cms.MediaGalleryData Media
        {
            get
            {
                return this._media;
            }
            set
            {
                this._media = value;
            }
        }
        #endregion
    }

    /// <summary>
    /// One kit option group's name and the chosen option. CartModel takes the first option listed
    /// in each configured group.
    /// </summary>
    public class KitItem : IKitItem
    {
        #region Private Data

        private string _name = string.Empty;
        private string _optionName = string.Empty;
        
        #endregion
        
        #region IKitItem

        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        /// <summary>
        /// Name of the option selected within the group named by Name.
        /// </summary>
        public string OptionName
        {
            get
            {
                return _optionName;
            }
            set
            {
                _optionName = value;
            }
        }
        
        #endregion
    }
}
