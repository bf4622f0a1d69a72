using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Contains strongly-typed properties a user can 
    /// use when adding query expressions using the fluent
    /// api.
    /// 
    /// For example: FilterExpression.Property("ProductId").EqualTo(0);
    /// </summary>
    public static class SearchECommerceProperty
    {
        /// <summary>
        /// These strings are the field names in the search index. Several differ from the public
        /// property name, such as CatalogNumber mapping to "folderid", so renaming a constant
        /// changes what the query targets.
        /// </summary>
        private const string ProductIdPropertyName = "contentid";
        private const string ProductLanguagePropertyName = "contentlanguage";
        private const string CatalogNumberPropertyName = "folderid";
        private const string DescriptionPropertyName = "description";
        private const string QuickLinkPropertyName = "quicklink";
        private const string PathPropertyName = "path";
        private const string RankPropertyName = "rank";
        private const string HighlightedSummaryPropertyName = "hithighlightedsummary";
        private const string SizePropertyName = "size";
        /// <summary>
        /// Product-specific fields carry an "e" prefix, while shared fields such as title, size and
        /// rank do not.
        /// </summary>
        private const string ProductTypePropertyName = "etype";
        private const string ProductTypeIdPropertyName = "xmlconfigid";
        private const string SkuNumberPropertyName = "eskunumber";
        private const string HeightPropertyName = "eheight";
        private const string WidthPropertyName = "ewidth";
        private const string LengthPropertyName = "elength";
        private const string WeightPropertyName = "eweight";
        private const string PurchasedPropertyName = "epurchased";
        private const string CurrencyIdPropertyName = "ecurrencyid";
        private const string ListPricePropertyName = "elistprice";
        private const string SalePricePropertyName = "esaleprice";
        private const string ImageUrlPropertyName = "eimage";
        private const string BuyablePropertyName = "ebuyable";
        private const string TitlePropertyName = "title";
        private const string DiscontinuedPropertyName = "ediscontinued";
        /// <summary>
        /// Each expression is created on first use and cached. Callers share one instance per field
        /// for the lifetime of the type.
        /// </summary>
        private static IntegerPropertyExpression idProperty;
        private static IntegerPropertyExpression productLanguageProperty;
        private static IntegerPropertyExpression catalogNumberProperty;
        private static StringPropertyExpression descriptionProperty;
        private static StringPropertyExpression quickLinkProperty;
        private static StringPropertyExpression pathProperty;
        private static StringPropertyExpression highlightedSummaryProperty;
        private static StringPropertyExpression imageUrlProperty;

        /// <summary>
        /// size (in bytes) of the document.  used by SortExpression.Size
        /// </summary>
        private static IntegerPropertyExpression sizeProperty;

        /// <summary>
        /// type identifies the type of document or record.  for e-commerce product (27)
        /// </summary>
        private static IntegerPropertyExpression productTypeProperty;

        /// <summary>
        /// type identifies the subtype of document or record based upon smart-form
        /// </summary>
        private static IntegerPropertyExpression productTypeIdProperty;
        
        /// <summary>
        /// Dimensions, weight and prices are decimal expressions, and the purchased count and
        /// currency id are integer expressions. The type picks the comparison methods available to
        /// callers.
        /// </summary>
        private static StringPropertyExpression skuNumberProperty;
        private static DecimalPropertyExpression heightProperty;
        private static DecimalPropertyExpression widthProperty;
        private static DecimalPropertyExpression lengthProperty;
        private static DecimalPropertyExpression weightProperty;
        private static IntegerPropertyExpression purchasedProperty;
        private static IntegerPropertyExpression currencyIdProperty;
        private static DecimalPropertyExpression listPriceProperty;
        private static DecimalPropertyExpression salePriceProperty;
        private static BooleanPropertyExpression buyableProperty;
        private static StringPropertyExpression titleProperty;

        /// <summary>
        /// result set ordering
        /// </summary>
        private static IntegerPropertyExpression rankProperty;

        /// <summary>
        /// Backing field for Discontinued, created lazily like the others.
        /// </summary>
        private static BooleanPropertyExpression discontinuedProperty;

        #region "Expressions"
    
        /// <summary>
        /// Gets the integer property expression for the id field.  expressions are scoped to the 
        /// index being queried.  Ids are not unique across indexes and can be mixed.
        /// </summary>
        public static IntegerPropertyExpression Id
        {
            get
            {
                // Lazy creation is not locked. Two threads may each build an instance, and the
                // last write wins, so callers must not rely on reference identity between
                // expressions.
                if (idProperty == null)
                {
                    idProperty = PropertyExpression.CreateIntegerProperty(ProductIdPropertyName, PropertyCategory.Core);
                }

                return idProperty;
            }
        }
    
        /// <summary>
        /// Gets the integer property expression for the language field.
        /// </summary>
        public static IntegerPropertyExpression Language
        {
            get
            {
                if (productLanguageProperty == null)
                {
                    productLanguageProperty = PropertyExpression.CreateIntegerProperty(ProductLanguagePropertyName, PropertyCategory.Core);
                }

                return productLanguageProperty;
            }
        }
    
        /// <summary>
        /// Gets the integer property expression for the catalognumber field.
        /// </summary>
        public static IntegerPropertyExpression CatalogNumber
        {
            get
            {
                if (catalogNumberProperty == null)
                {
                    // Catalog numbers are filtered through the folder id field, not a separate
                    // catalog field.
                    catalogNumberProperty = PropertyExpression.CreateIntegerProperty(CatalogNumberPropertyName, PropertyCategory.Core);
                }

                return catalogNumberProperty;
            }
        }
    
        /// <summary>
        /// Gets the string property expression for the description field.
        /// </summary>
        public static StringPropertyExpression Description
        {
            get
            {
                if ((object)descriptionProperty == null)
                {
                    descriptionProperty = PropertyExpression.CreateStringProperty(DescriptionPropertyName, PropertyCategory.Core);
                }

                return descriptionProperty;
            }
        }
    
        /// <summary>
        /// Gets the string property expression for the quicklink field.
        /// </summary>
        public static StringPropertyExpression QuickLink
        {
            get
            {
                if ((object)quickLinkProperty == null)
                {
                    quickLinkProperty = PropertyExpression.CreateStringProperty(QuickLinkPropertyName, PropertyCategory.Core);
                }

                return quickLinkProperty;
            }
        }
    
        /// <summary>
        /// Gets the string property expression for the imageurl field.
        /// </summary>
        public static StringPropertyExpression ImageUrl
        {
            get
            {
                if ((object)imageUrlProperty == null)
                {
                    imageUrlProperty = PropertyExpression.CreateStringProperty(ImageUrlPropertyName, PropertyCategory.Core);
                }

                return imageUrlProperty;
            }
        }

        /// <summary>
        /// search property for folder path
        /// </summary>
        public static StringPropertyExpression PathCategory
        {
            get
            {
                if ((object)pathProperty == null)
                {
                    // Unlike most fields here, path is created without PropertyCategory.Core, so
                    // it uses the factory's default category.
                    pathProperty = PropertyExpression.CreateStringProperty(PathPropertyName);
                }
    
                return pathProperty;
            }
        }

        /// <summary>
        /// Gets the numeric property for ordering results.
        /// </summary>
        public static IntegerPropertyExpression Rank
        {
            get
            {
                if (rankProperty == null)
                {
                    // Rank has its own factory method instead of a named integer property.
                    // RankPropertyName is not used by it.
                    rankProperty = PropertyExpression.CreateRankProperty();
                }

                return rankProperty;
            }
        }

        /// <summary>
        /// search property for search summary
        /// </summary>
        public static StringPropertyExpression HighlightedSummary
        {
            get
            {
                if ((object)highlightedSummaryProperty == null)
                {
                    // Created without a category, like Path, Title and Size.
                    highlightedSummaryProperty = PropertyExpression.CreateStringProperty(HighlightedSummaryPropertyName);
                }

                return highlightedSummaryProperty;
            }
        }

        /// <summary>
        /// Gets the size of the document.
        /// </summary>
        public static IntegerPropertyExpression Size
        {
            get
            {
                if (sizeProperty == null)
                {
                    // Size is in bytes and is used for sorting by document size.
                    sizeProperty = PropertyExpression.CreateIntegerProperty(SizePropertyName);
                }

                return sizeProperty;
			}
        }

        /// <summary>
        /// Gets a property that contains content type, for e-commerce product (27):
        /// SEARCH_CONTENT_PRODUCT = 27,
        /// </summary>
        public static IntegerPropertyExpression ProductType
        {
            get
            {
                if (productTypeProperty == null)
                {
                    // Filter this with 27 to restrict results to products, as the summary notes.
                    productTypeProperty = PropertyExpression.CreateIntegerProperty(ProductTypePropertyName, PropertyCategory.Core);
                }

                return productTypeProperty;
            }
        }

        /// <summary>
        /// Gets a property that contains product type id, based upon smart-form
        /// </summary>
        public static IntegerPropertyExpression ProductTypeId
        {
            get
            {
                if (productTypeIdProperty == null)
                {
                    // Holds the smart-form configuration id that distinguishes product subtypes.
                    productTypeIdProperty = PropertyExpression.CreateIntegerProperty(ProductTypeIdPropertyName, PropertyCategory.Core);
                }

                return productTypeIdProperty;
			}
        }
        
        /// <summary>
        /// Gets the string property expression for the skunumber field.
        /// </summary>
        public static StringPropertyExpression SkuNumber
        {
            get
            {
                if ((object)skuNumberProperty == null)
                {
                    skuNumberProperty = PropertyExpression.CreateStringProperty(SkuNumberPropertyName, PropertyCategory.Core);
                }

                return skuNumberProperty;
            }
        }

        /// <summary>
        /// Gets the decimal property expression for the height field.
        /// </summary>
        public static DecimalPropertyExpression Height
        {
            get
            {
                if (heightProperty == null)
                {
                    heightProperty = PropertyExpression.CreateDecimalProperty(HeightPropertyName, PropertyCategory.Core);
                }

                return heightProperty;
            }
        }

        /// <summary>
        /// Gets the decimal property expression for the width field.
        /// </summary>
        public static DecimalPropertyExpression Width
        {
            get
            {
                if (widthProperty == null)
                {
                    widthProperty = PropertyExpression.CreateDecimalProperty(WidthPropertyName, PropertyCategory.Core);
                }

                return widthProperty;
            }
        }

        /// <summary>
        /// Gets the decimal property expression for the length field.
        /// </summary>
        public static DecimalPropertyExpression Length
        {
            get
            {
                if (lengthProperty == null)
                {
                    lengthProperty = PropertyExpression.CreateDecimalProperty(LengthPropertyName, PropertyCategory.Core);
                }

                return lengthProperty;
            }
        }

        /// <summary>
        /// Gets the decimal property expression for the weight field.
        /// </summary>
        public static DecimalPropertyExpression Weight
        {
            get
            {
                if (weightProperty == null)
                {
                    weightProperty = PropertyExpression.CreateDecimalProperty(WeightPropertyName, PropertyCategory.Core);
                }

                return weightProperty;
            }
        }

        /// <summary>
        /// Gets the integer property expression for the purchased field.
        /// </summary>
        public static IntegerPropertyExpression Purchased
        {
            get
            {
                if (purchasedProperty == null)
                {
                    purchasedProperty = PropertyExpression.CreateIntegerProperty(PurchasedPropertyName, PropertyCategory.Core);
                }

                return purchasedProperty;
            }
        }

        /// <summary>
        /// Gets a property that contains the currency id.
        /// </summary>
        public static IntegerPropertyExpression CurrencyId
        {
            get
            {
                if (currencyIdProperty == null)
                {
                    currencyIdProperty = PropertyExpression.CreateIntegerProperty(CurrencyIdPropertyName, PropertyCategory.Core);
                }

                return currencyIdProperty;
			}
        }

        /// <summary>
        /// Gets the decimal property expression for the listprice field.
        /// </summary>
        public static DecimalPropertyExpression ListPrice
        {
            get
            {
                if (listPriceProperty == null)
                {
                    listPriceProperty = PropertyExpression.CreateDecimalProperty(ListPricePropertyName, PropertyCategory.Core);
                }

                return listPriceProperty;
            }
        }

        /// <summary>
        /// Gets the decimal property expression for the saleprice field.
        /// </summary>
        public static DecimalPropertyExpression SalePrice
        {
            get
            {
                if (salePriceProperty == null)
                {
                    salePriceProperty = PropertyExpression.CreateDecimalProperty(SalePricePropertyName, PropertyCategory.Core);
                }

                return salePriceProperty;
            }
        }

        /// <summary>
        /// Gets the boolean property expression for the buyable field.
        /// </summary>
        public static BooleanPropertyExpression Buyable
        {
            get
            {
                if (buyableProperty == null)
                {
                    // Boolean expression, so only true/false comparisons apply.
                    buyableProperty = PropertyExpression.CreateBooleanProperty(BuyablePropertyName, PropertyCategory.Core);
                }

                return buyableProperty;
            }
        }

        /// <summary>
        /// search property for titles
        /// </summary>
        public static StringPropertyExpression Title
        {
            get
            {
                if ((object)titleProperty == null)
                {
                    // Title takes the default category, unlike the Core product fields.
                    titleProperty = PropertyExpression.CreateStringProperty(TitlePropertyName);
                }
    
                return titleProperty;
            }
        }

        /// <summary>
        /// Gets the boolean property expression for the discontinued field.
        /// </summary>
        public static BooleanPropertyExpression Discontinued
        {
            get
            {
                if (discontinuedProperty == null)
                {
                    discontinuedProperty = PropertyExpression.CreateBooleanProperty(DiscontinuedPropertyName, PropertyCategory.Core);
                }

                return discontinuedProperty;
            }
        }

        #endregion
    }
}
