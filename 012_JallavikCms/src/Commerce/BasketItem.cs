/*
 * Holds one basket line: product identity, quantity, prices and physical data, with getters that
 * change their source by ProductType. For Variant items, SalePrice, TaxClassId, Dimensions and
 * Weight come from the attached BasketVariantData instead of the item's own fields. For Kit items,
 * SalePrice adds the option price modifiers from Configuration, and Configuration is returned only
 * for kits. AdjustedTotal and IsTangible are built on those getters and follow the same rules, and
 * the copy constructor shares nested objects rather than cloning them.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    [Serializable()]
    public class BasketItem
    {
        #region Constructor

        public BasketItem()
        { }

        /// <summary>
        /// Create a shallow copy of an item
        /// </summary>
        /// <param name="basketItem">the item to copy</param>
        public BasketItem(BasketItem basketItem)
        {
            // Configuration is read through its getter, so a source that is not a Kit hands over
            // null, and the copy's configuration field becomes null instead of an empty object.
            this.Configuration = basketItem.Configuration;
            this.Id = basketItem.Id;
            this.ListPrice = basketItem.ListPrice;
            this.ProductId = basketItem.ProductId;
            this.ProductLanguage = basketItem.ProductLanguage;
            this.ProductType = basketItem.ProductType;
            // The raw field is copied instead of SalePrice because that getter already adds the
            // kit modifier or swaps in the variant price; copying its result would make the copy
            // add the kit modifier a second time.
            this._salePrice = basketItem._salePrice;
            this.ProductSku = basketItem.ProductSku;
            this.ProductTitle = basketItem.ProductTitle;
            this.Quantity = basketItem.Quantity;
            // TaxClassId, Weight and Dimensions go through getters that redirect for variants, so
            // a Variant source fills the copy's own fields with the variant's values; the copy
            // reports the same values because Variant is shared too.
            this.TaxClassId = basketItem.TaxClassId;
            this.Variant = basketItem.Variant;
            this.Weight = basketItem.Weight;
            this.Dimensions = basketItem.Dimensions;
            this.Pricing = basketItem.Pricing;
            this.Image = basketItem.Image;
            this.ImageThumbnail = basketItem.ImageThumbnail;
            this.Media = basketItem.Media;
            this.Quicklink = basketItem.Quicklink;
            this.IsInventoryManagementDisabled = basketItem.IsInventoryManagementDisabled;
        }

        #endregion

        #region Members

        private long _id;
        private int _skuQuantity;
        private string _sku = "";
        private string _skuName = "";
        /// <summary>
        /// The base price: kits add option modifiers to it, and variants ignore it.
        /// </summary>
        private decimal _salePrice;
        private decimal _listPrice;
        private decimal _adjustedPrice;
        private long _productId;
        private long _productLang = 1033; // EK_DEFAULT_LANG_ID aka EK_USA_LANG_ID
        private Jallavik.Cms.Common.EkEnumeration.CatalogEntryType _productType;
        /// <summary>
        /// _Config and _variant start as empty objects, so the Kit and Variant getters do not
        /// return null on a new item.
        /// </summary>
        private KitConfigData _Config = new KitConfigData();
        private BasketVariantData _variant = new BasketVariantData();
        private long _taxClass;
        private string _quicklink;
        private bool _disableInventory;

        // v2 additions
        private Dimensions _dimensions = new Dimensions();
        private Weight _weight = new Weight();
        private PricingData _pricing = new PricingData();
        private string _image = "";
        private string _imageThumbnail = "";
        private MediaGalleryData _media = new MediaGalleryData();

        #endregion

        #region Properties

        public string ProductSku
        {
            get { return _sku; }
            set { _sku = value; }
        }

        public string ProductTitle
        {
            get { return _skuName; }
            set { _skuName = value; }
        }

        public string Quicklink
        {
            get { return _quicklink; }
            set { _quicklink = value; }
        }


        public int Quantity
        {
            get { return _skuQuantity; }
            set { _skuQuantity = value; }
        }

        /// <summary>
        /// Provides Product Info (Sale Price)
        /// </summary>
        public decimal SalePrice
        {
            get
            {
                // Types other than Variant and Kit return the stored base price unchanged.
                decimal returnSalePrice = _salePrice;
                switch (this.ProductType)
                {
                    case (EkEnumeration.CatalogEntryType.Variant):
                        // Variant items take the variant's own sale price and ignore _salePrice
                        // completely.
                        returnSalePrice = Variant.SalePrice;
                        break;

                    case (EkEnumeration.CatalogEntryType.Kit):
                        // Kit items add the summed option modifiers, so a base of 50 with options
                        // +5 and -2 gives 53; this needs Configuration to be non-null.
                        returnSalePrice = returnSalePrice + Configuration.PriceModifier;
                        break;
                }
                return returnSalePrice;
            }
            set { _salePrice = value; }
        }

        public decimal ListPrice
        {
            get { return _listPrice; }
            set { _listPrice = value; }
        }

        public virtual decimal AdjustedTotal
        {
            // Uses the derived SalePrice, so the kit above with Quantity 3 totals 53 * 3 = 159.
            get { return SalePrice * Quantity; }
        }


        public long ProductId
        {
            get { return this._productId; }
            set { this._productId = value; }
        }

        /// <summary>
        /// The Id of the basket item
        /// </summary>
        public long Id
        {
            get { return this._id; }
            set { this._id = value; }
        }

        public long ProductLanguage
        {
            get { return this._productLang; }
            set { this._productLang = value; }
        }


        /// <summary>
        /// Provides Product Info (Type)
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.CatalogEntryType ProductType
        {
            get { return _productType; }
            set { _productType = value; }
        }

        /// <summary>
        /// Get the KitConfigData List for the selected product
        /// </summary>
        public KitConfigData Configuration
        {
            get
            {
                // Non-kit items report null here even though _Config holds an object, so callers
                // must check ProductType or null first.
                if (_productType == EkEnumeration.CatalogEntryType.Kit)
                {
                    return _Config;
                }
                else
                    return null;
            }
            set { this._Config = value; }
        }

        public BasketVariantData Variant
        {
            get { return _variant; }
            set { this._variant = value; }
        }

        public long TaxClassId
        {
            get
            {
                // Variants report the variant's tax class; the setter still writes _taxClass,
                // which cannot be seen while ProductType is Variant.
                if (this.ProductType == EkEnumeration.CatalogEntryType.Variant)
                    return this.Variant.TaxClassId;
                else
                    return _taxClass;
            }
            set { _taxClass = value; }
        }

        public bool IsInventoryManagementDisabled
        {
            get { return this._disableInventory; }
            set { _disableInventory = value; }
        }

        public string Image
        {
            get { return this._image; }
            set { this._image = value; }
        }

        public string ImageThumbnail
        {
            get { return this._imageThumbnail; }
            set { this._imageThumbnail = value; }
        }

        /// <summary>
        /// Returns true if all dimensions and the weight amount have been provided.
        /// </summary>
        public bool IsTangible
        {
            get
            {
                // Reads through the Dimensions and Weight getters, so a Variant item is judged by
                // its variant; any measure of zero or less, e.g. Length 0 with Height 10, gives
                // false.
                return Dimensions.Height > 0 && Dimensions.Width > 0 &&
                    Dimensions.Length > 0 && Weight.Amount > 0;
            }
        }

        public Dimensions Dimensions
        {
            get
            {
                // Setting Dimensions on a Variant item changes only the hidden _dimensions field;
                // Weight below follows the same rule.
                if (this.ProductType == EkEnumeration.CatalogEntryType.Variant)
                    return this.Variant.Dimensions;
                return this._dimensions;
            }
            set { this._dimensions = value; }
        }

        public Weight Weight
        {
            get
            {
                if (this.ProductType == EkEnumeration.CatalogEntryType.Variant)
                    return this.Variant.Weight;
                else
                    return this._weight;
            }
            set { this._weight = value; }
        }

        public PricingData Pricing
        {
            get { return this._pricing; }
            set { this._pricing = value; }
        }

        public MediaGalleryData Media
        {
            get { return this._media; }
            set { this._media = value; }
        }

        #endregion
    }
}
