using System;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{

    /// <summary>
    /// Holds information about an entry - Polymorphically maps to all entries types (ProductData, KitData, SubscriptionData, BundleData)
    /// </summary>
    [Serializable()]
    [KnownType(typeof(ProductData))]
    [KnownType(typeof(KitData))]
    [KnownType(typeof(BundleData))]
    [KnownType(typeof(ProductVariantData))]
    public abstract class EntryData
    {
        #region Members
        private long _id;
        private long _folderId;
        private List<ContentMetaData> _metadataList = new List<ContentMetaData>();
        private string _image = "";
        /// <summary>
        /// Defaults to true so data that never sets it counts as published.
        /// </summary>
        private bool _isPublished = true; // This is there for backward compatibility, default to true
        /// <summary>
        /// Stored as an int, starting at 1.
        /// </summary>
        private int m_iEndDateAction = 1;
        // Catalog Entry Type
        private ProductTypeData _productType = new ProductTypeData();
        private string _imageThumbnail = "";
        private string _comment = "";
        /// <summary>
        /// Both statuses start as "A".
        /// </summary>
        private string _contentStatus = "A";
        private string _entryStatus = "A";
        private int _statusLanguage;
        /// <summary>
        /// Taken as UTC when created. Later values are stored exactly as assigned.
        /// </summary>
        private DateTime _dateModified = DateTime.UtcNow;
        private string _editorFirstName = "";
        private string _editorLastName = "";
        /// <summary>
        /// Same default language id as the basket classes.
        /// </summary>
        private int _language = 1033;
        private long _templateId = 0;
        private string _title = "";
        private string _html = "";
        private string _summary = "";
        /// <summary>
        /// MinValue and MaxValue leave the entry with no go-live date or end date by default.
        /// </summary>
        private DateTime _goLive = DateTime.MinValue;
        private DateTime _endDate = DateTime.MaxValue;
        private long _lastEditorId;
        private bool _markForDeletion = false;
        private bool _isArchived = false;
        private bool _isAvailable = true;
        private string _partNumber = "";
        private string _url = "";
        private bool _isBuyable = true;
        private Common.EkEnumeration.CatalogEntryType _entryType;
        private long _taxClass;
        private string _quicklink = "";
        /// <summary>
        /// Starts at 1, so any quantity is a multiple. A value of 0 would break divisibility checks
        /// done elsewhere.
        /// </summary>
        private int _quantityMultiple = 1;
        /// <summary>
        /// These stock fields have no properties here, so only Inventory-related code elsewhere
        /// could use them.
        /// </summary>
        private int _unitsInStock = 0;
        private int _unitsOnOrder = 0;
        private int _reorderLevel = 0;
        private long _numberSold = 0;
        private long _currencyId;
        // v2 additions
        private long _versionId = 0;
        private Weight _weight = new Weight();
        private Dimensions _dimensions = new Dimensions();
        private PricingData _pricing = new PricingData();
        private bool _disableInventory;
        /// <summary>
        /// Searchable by default.
        /// </summary>
        bool _searchable = true;
        private MediaGalleryData _media = new MediaGalleryData();
        private List<EntryAttributeData> _entryAttributes = new List<EntryAttributeData>();

        private Common.AnalyticsData _analyticsData = new Common.AnalyticsData();

        // injected inventory data
        private InventoryData _inventory = new InventoryData();

        #endregion

        #region Constructors

        public EntryData()
        {
        }

        /// <summary>
        /// Sets the type without a language, so LanguageId stays 1033.
        /// </summary>
        public EntryData(Common.EkEnumeration.CatalogEntryType entryType)
        {
            _entryType = entryType;
        }

        /// <summary>
        /// Product Data Constructor
        /// </summary>
        public EntryData(int languageId, Common.EkEnumeration.CatalogEntryType entryType)
        {
            this._language = languageId;
            this._entryType = entryType;
        }

        #endregion

        #region Properties

        public long Id { get { return _id; } set { _id = value; } }
        /// <summary>
        /// The folder this product is assigned to
        /// </summary>
        public long FolderId { get { return _folderId; } set { _folderId = value; } }
        /// <summary>
        /// List of meta data for the product
        /// </summary>
        public List<ContentMetaData> Metadata { get { return _metadataList; } set { _metadataList = value; } }
        /// <summary>
        /// The main product image
        /// </summary>
        public string Image { get { return _image; } set { _image = value; } }
        /// <summary>
        /// Product can be marked inactive here, either by user or system
        /// </summary>
        public bool IsPublished { get { return _isPublished; } set { _isPublished = value; } }		// This is there for backward compatibility, default to true
        /// <summary>
        /// Determines what happens to the product when end Date is reached
        /// </summary>
        public int EndDateAction { get { return this.m_iEndDateAction; } set { this.m_iEndDateAction = value; } }
        /// <summary>
        /// Product Type . Holds ProductType, Name , etc.
        /// </summary>
        public ProductTypeData ProductType { get { return _productType; } set { _productType = value; } }
        /// <summary>
        /// Product Page Template ID
        /// </summary>
        public long TemplateId { get { return this._templateId; } set { this._templateId = value; } }
        /// <summary>
        /// Alternative product image
        /// </summary>
        public string ImageThumbnail { get { return this._imageThumbnail; } set { this._imageThumbnail = value; } }
        /// <summary>
        /// Comment from the last modification
        /// </summary>
        public string Comment { get { return this._comment; } set { this._comment = value; } }
        /// <summary>
        /// Entry Status
        /// </summary>
        public string Status { get { return this._entryStatus; } set { this._entryStatus = value; } }
        public int StatusLanguage
        {
            get { return _statusLanguage; }
            set { _statusLanguage = value; }
        }
        /// <summary>
        /// Content Status
        /// </summary>
        public string ContentStatus { get { return this._contentStatus; } set { this._contentStatus = value; } }
        /// <summary>
        /// When the entry was last modified
        /// </summary>
        public DateTime DateModified { get { return this._dateModified; } set { this._dateModified = value; } }
        /// <summary>
        /// Last Editor First Name
        /// </summary>
        public string LastEditorFirstName { get { return this._editorFirstName; } set { this._editorFirstName = value; } }
        /// <summary>
        /// Last Editor Last Name
        /// </summary>
        public string LastEditorLastName { get { return this._editorLastName; } set { this._editorLastName = value; } }
        /// <summary>
        /// Last Modifier's Id
        /// </summary>
        public long LastEditorId { get { return this._lastEditorId; } set { this._lastEditorId = value; } }

        /// <summary>
        /// Language ID for this product version
        /// </summary>
        public int LanguageId { get { return this._language; } set { this._language = value; } }

        public string Title { get { return this._title; } set { this._title = value; } }

        public string Html { get { return this._html; } set { this._html = value; } }
        public string Summary { get { return this._summary; } set { this._summary = value; } }
        public DateTime GoLive { get { return this._goLive; } set { this._goLive = value; } }
        public DateTime EndDate { get { return this._endDate; } set { this._endDate = value; } }
        /// <summary>
        /// Returns true if product is archived
        /// </summary>
        public bool IsArchived { get { return this._isArchived; } set { this._isArchived = value; } }
        /// <summary>
        /// Returns true if product is in stock, false for not in stock
        /// </summary>
        public bool IsAvailable { get { return _isAvailable; } set { _isAvailable = value; } }
        /// <summary>
        /// Returns true if product is marked for deletion
        /// </summary>
        public bool IsMarkedForDeletion { get { return this._markForDeletion; } set { this._markForDeletion = value; } }
        /// <summary>
        /// Part number of product
        /// </summary>
        public string Sku { get { return this._partNumber; } set { this._partNumber = value; } }
        /// <summary>
        /// URL specific to product - SEO Value
        /// </summary>
        public string Url { get { return this._url; } set { this._url = value; } }
        /// <summary>
        /// Product can be added to basket
        /// </summary>
        public bool IsBuyable { get { return this._isBuyable; } set { this._isBuyable = value; } }

        /// <summary>
        /// Returns true if all dimensions and the weight amount have been provided.
        /// </summary>
        public bool IsTangible
        {
            // Unlike BasketItem this never looks at a variant, and it needs all three dimensions
            // and the weight to be greater than zero.
            get
            {
                return Dimensions.Height > 0 && Dimensions.Width > 0 &&
                    Dimensions.Length > 0 && Weight.Amount > 0;
            }
        }

        /// <summary>
        /// Product can only be sold in quanities that are multiples of this value
        /// </summary>
        public int QuantityMultiple { get { return _quantityMultiple; } set { _quantityMultiple = value; } }
        /// <summary>
        /// Product Catalog Entry type - PRODUCT,PACKAGE,KIT,etc.
        /// </summary>
        public virtual Common.EkEnumeration.CatalogEntryType EntryType { get { return this._entryType; } set { this._entryType = value; } }
        /// <summary>
        /// Used for calculation of tax in cart
        /// </summary>
        public long TaxClassId { get { return this._taxClass; } set { this._taxClass = value; } }
        /// <summary>
        /// Product quicklink code
        /// </summary>
        public string Quicklink { get { return this._quicklink; } set { this._quicklink = value; } }
        /// <summary>
        /// number of times this item has been sold
        /// </summary>
        public long NumberSold { get { return this._numberSold; } set { this._numberSold = value; } }
        /// <summary>
        /// Version ID
        /// </summary>
        public long VersionId { get { return this._versionId; } set { this._versionId = value; } }

        /// <summary>
        /// Sets whether the item should be indexed during a search request.
        /// </summary>
        public bool IsSearchable
        {
            get { return this._searchable; }
            set { this._searchable = value; }
        }

        /// <summary>
        /// Returns the dimensions of the Entry
        /// </summary>
        public Dimensions Dimensions
        {
            get { return this._dimensions; }
            set { this._dimensions = value; }
        }

        /// <summary>
        /// Returns the weight of the Entry
        /// </summary>
        public Weight Weight
        {
            get { return this._weight; }
            set { this._weight = value; }
        }

        /// <summary>
        /// Pricing information for the Entry
        /// </summary>
        public PricingData Pricing {
            get { return this._pricing; }
            set { this._pricing = value; }
        }

        /// <summary>
        /// Returns the sales price of the item
        /// provided in the configured primary currency
        /// </summary>
        public decimal SalePrice
        {
            // The literal 1 passed ahead of CurrencyId goes to GetSalePriceByCurrencyId as it
            // stands. A null Pricing gives 0 instead of throwing.
            get
            {
                if (this.Pricing == null)
                {
                    return decimal.Zero;
                }
                return this.Pricing.GetSalePriceByCurrencyId(1, this.CurrencyId);
            }
        }

        public decimal ListPrice
        {
            // Guards against null Pricing like SalePrice does, but looks up by CurrencyId alone.
            get
            {
                if (this.Pricing == null)
                {
                    return decimal.Zero;
                }
                return this.Pricing.GetListPriceByCurrencyId(this.CurrencyId);
            }
        }

        /// <summary>
        /// An identifier for the default currency for this product. It is up to
        /// the provider and client to determine how to match Ids to currencies.
        /// </summary>
        public long CurrencyId
        {
            // Defaults to 0 until set, and that 0 is what the price lookups receive.
            get { return this._currencyId; }
            set { this._currencyId = value; }
        }

        /// <summary>
        /// Returns true when inventory management for this product should be disabled.
        /// </summary>
        public bool DisableInventoryManagement
        {
            get { return this._disableInventory; }
            set { _disableInventory = value; }
        }

        public MediaGalleryData Media
        {
            get { return this._media; }
            set { this._media = value; }
        }

        public List<EntryAttributeData> Attributes
        {
            get { return this._entryAttributes; }
            set { this._entryAttributes = value; }
        }

        public Common.AnalyticsData AnalyticsInfo
        {
            get { return this._analyticsData; }
            set { this._analyticsData = value; }
        }
        #endregion
    }

    
}
