namespace Jallavik.Cms.Commerce
{
	using Jallavik.Cms;
	using System;
	using System.Runtime.Serialization;

	#region EntryProperty Enum

	/// <summary>
	/// Represents the <see cref="EntryProperty"/>.
	/// </summary>
	/// <remarks>
	/// <para>This <c>enum</c> defines a set of the features available for
	/// a product catalog entry instance 
	/// (<see cref="Jallavik.Cms.Commerce.CatalogEntryData" />).</para>
	/// </remarks>
	public enum EntryProperty
	{
		/// <summary>
		/// The ID of the item.
		/// </summary>
		[EnumMember]
		Id
		/// <summary>
		/// The languageId of the item.
		/// </summary>
		, [EnumMember]
		LanguageId
		/// <summary>
		/// The title of the item.
		/// </summary>
		, [EnumMember]
		Title
		/// <summary>
		/// The html content of the item.
		/// </summary>
		, [EnumMember]
		Html
		/// <summary>
		/// The summary content of the item.
		/// </summary>
		, [EnumMember]
		Summary
		/// <summary>
		/// The media content of the item.
		/// </summary>
		, [EnumMember]
		Media
		/// <summary>
		/// The salePrice of the item.
		/// </summary>
		, [EnumMember]
		SalePrice
		/// <summary>
		/// The listPrice of the item.
		/// </summary>
		, [EnumMember]
		ListPrice
		/// <summary>
		/// The SKU of the item.
		/// </summary>
		, [EnumMember]
		Sku
		/// <summary>
		/// The catalogId of the item.
		/// </summary>
		, [EnumMember]
		CatalogId
		/// <summary>
		/// The productTypeId of the item.
		/// </summary>
		, [EnumMember]
		ProductTypeId
		/// <summary>
		/// The lastEditorLastName of the item.
		/// </summary>
		, [EnumMember]
		LastEditorLastName
		/// <summary>
		/// The lastEditorFirstName of the item.
		/// </summary>
		, [EnumMember]
		LastEditorFirstName
		/// <summary>
		/// The lastEditDate of the item.
		/// </summary>
		, [EnumMember]
		LastEditDate
		/// <summary>
		/// The endDate of the item.
		/// </summary>
		, [EnumMember]
		EndDate
		/// <summary>
		/// The goLive of the item.
		/// </summary>
		, [EnumMember]
		GoLive
		/// <summary>
		/// The currencyId of the item.
		/// </summary>
		, [EnumMember]
		CurrencyId
		/// <summary>
		/// The taxClassId of the item.
		/// </summary>
		, [EnumMember]
		TaxClassId
		/// <summary>
		/// The entryType of the item.
		/// </summary>
		, [EnumMember]
		EntryType
		/// <summary>
		/// The isArchived of the item.
		/// </summary>
		, [EnumMember]
		IsArchived
		/// <summary>
		/// The isBuyable of the item.
		/// </summary>
		, [EnumMember]
		IsBuyable
		/// <summary>
		/// The isPublished of the item.
		/// </summary>
		, [EnumMember]
		IsPublished
		/// <summary>
		/// The numberRated of the item.
		/// </summary>
		, [EnumMember]
		NumberRated
		/// <summary>
		/// The averageRating of the item.
		/// </summary>
		, [EnumMember]
		AverageRating
		/// <summary>
		/// The status of the item.
		/// </summary>
		, [EnumMember]
		Status
		/// <summary>
		/// The contentStatus of the item.
		/// </summary>
		, [EnumMember]
		ContentStatus
		/// <summary>
		/// The viewCount of the item.
		/// </summary>
		, [EnumMember]
		ViewCount
		/// <summary>
		/// The TaxItemsDisplayOrder of the item.
		/// </summary>
		, [EnumMember]
		TaxItemsDisplayOrder
		/// <summary>
		/// The CollItemsDisplayOrder of the item.
		/// </summary>
		, [EnumMember]
		CollItemsDisplayOrder
        /// <summary>
        /// The ReturnEntryPricebookprice of the item.
        /// </summary>
        , [EnumMember]
        ReturnEntryPricebookprice
        /// <summary>
        /// The Catalog Entry in search mode.
        /// </summary>
        , [EnumMember]
        IsSearchable
		/// <summary>
		/// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
		/// </summary>
		, [EnumMember] AttributeDataType
		, [EnumMember] AttributeDisplayOrder
		, [EnumMember] AttributeValue
		, [EnumMember] CategoryDisplayOrder
		, [EnumMember] MainEntryId
		, [EnumMember] TypeId
		, [EnumMember] XmlConfig
		, [EnumMember] Comment
		, Archived = IsArchived
		, RatingsCount = NumberRated
		, Buyable = IsBuyable
		, CategoryId = CatalogId
		, ContentLanguage = LanguageId
		, ContentRatingAverage = AverageRating
		, ContentRatingCount = NumberRated
		, ContentViewCount = ViewCount
		, Discontinued = IsArchived
		, DisplayDate = GoLive
		, EntryStatus = Status
		, ExpireDate = EndDate
		, FolderId = CatalogId
		, Published = IsPublished
		, SKU = Sku
		, Searchable = IsSearchable
		, SkuNumber = Sku
		, TaxClass = TaxClassId
		, TaxonomyItemDisplayOrder = TaxItemsDisplayOrder
		, Teaser = Summary
		, XmlConfigId = ProductTypeId
	}
	#endregion
}
