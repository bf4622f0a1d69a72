using System;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// EntryAttributeCriteria Properties for creating the Properties Enum
    /// </summary>
    public enum EntryAttributeCriteriaProperty
    {
        /// <summary>
        /// Gets or Sets the Entry Id
        /// </summary>
        EntryId 
        /// <summary>
        /// Gets or Sets the language Id
        /// </summary>
        , LanguageId 
        /// <summary>
        /// Gets or Sets the title
        /// </summary>
        , Title 
        /// <summary>
        /// Gets or Sets the SalePrice
        /// </summary>
        , SalePrice 
        /// <summary>
        /// Gets or Sets the list price
        /// </summary>
        , ListPrice 
        /// <summary>
        /// Gets or Sets the SKU
        /// </summary>
        , Sku 
        /// <summary>
        /// Gets or Sets the Catalog Id
        /// </summary>
        , CatalogId 
        /// <summary>
        /// Gets or Sets the product type Id
        /// </summary>
        , ProductTypeId 
        /// <summary>
        /// Gets or Sets the last editor last name
        /// </summary>
        , LastEditorLastName 
        /// <summary>
        /// Gets or Sets the last editor first name
        /// </summary>
        , LastEditorFirstName 
        /// <summary>
        /// Gets or Sets the last edit date
        /// </summary>
        , LastEditDate 
        /// <summary>
        /// Gets or Sets the end date
        /// </summary>
        , EndDate 
        /// <summary>
        /// Gets or Sets the Go Live Date
        /// </summary>
        , GoLive 
        /// <summary>
        /// Gets or Sets the Currency Id
        /// </summary>
        , CurrencyId 
        ///<summary> 
        /// Gets or Sets the Tax Class Id
        /// </summary>
        , TaxClassId 
        /// <summary>
        /// Gets or Sets the entry type
        /// </summary>
        , EntryType 
        /// <summary>
        /// Gets or Sets the isArchived
        /// </summary>
        , IsArchived
        /// <summary>
        /// Gets or Sets if the entry is buyable
        /// </summary>
        , IsBuyable 
        /// <summary>
        /// Gets or Sets if the entry is published
        /// </summary>
        , IsPublished 
        /// <summary>
        /// Gets or Sets the Attribute Id
        /// </summary>
        , AttributeId, 
        /// <summary>
        /// Gets or Sets the attribute name
        /// </summary>
        AttributeName
        /// <summary>
        /// Gets or Sets the display order of the attribute
        /// </summary>
        , AttributeDisplayOrder
        /// <summary>
        /// Gets or Sets the attribute data type
        /// </summary>
        , AttributeDataType
        /// <summary>
        /// Gets or Sets the attribute value
        /// </summary>
        , AttributeValue
        /// <summary>
        /// Gets or Sets the currency of the pricebook entry
        /// </summary>
        , PricebookPrice
        /// <summary>
        /// Gets or Sets the Pricebook ID
        /// </summary>
        , PricebookId
        /// <summary>
        /// Adds support for IsSearchable in EntryAttributeCriteria
        /// </summary>
        , IsSearchable
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        , AttributeTypeId = AttributeId
        , Buyable = IsBuyable
        , CategoryId = CatalogId
        , Discontinued = IsArchived
        , EntryLastEditFirstName = LastEditorFirstName
        , EntryLastEditLastName = LastEditorLastName
        , Published = IsPublished
        , Searchable = IsSearchable
        , SkuNumber = Sku
        , TaxClass = TaxClassId
    }
}
