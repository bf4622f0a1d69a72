using System.Xml.Serialization;
namespace Jallavik.Cms.WebSearch.SearchData
{
	/// <summary>
	/// How search terms are combined. none is zero and means no operator.
	/// </summary>
	public enum WebSearchType
	{
		none = 0,
		and = 1,
		or = 2,
		andnot = 3,
		near = 4,
		weighted = 5,
		exact = 6,
	}
	/// <summary>
	/// Lexogrpahical search sort fields.
	/// </summary>
	public enum WebSearchOrder
	{
		Title,
		Id,
		DateCreated,
		DateModified,
		Editor,
		Rank,
		/// <summary>
		/// The numeric order of these members matters wherever the value is stored or passed as an
		/// integer.
		/// </summary>
		ContentLanguage,//used for site analytics
		FolderId,
		ContentType,
		MapLongitude,//Added for 3.0
		MapLatitude,
		FolderName,
		MapAddress,
		GoLiveDate,
		ExpiryDate,
		ExpiryType,
		TaxCategory,
		CMSPath,
		CMSSize,
		MapDate

	}
	/// <summary>
	/// Lexographical search direction type
	/// </summary>
	public enum WebSearchOrderByDirection
	{
		Ascending = 0,
		Descending=1
	}

	/// <summary>
	/// Numbers 0 to 6 line up with SearchDocumentType, which adds products and pageBuilder.
	/// </summary>
	public enum WebSearchFor
	{
		all = 0,
		html = 1,
		documents = 2,
		images = 3,
		multimedia = 4,
		discussionTopic = 5,
		tags = 6
	}

	public enum WebSearchResultType
	{
		html,
		dataTable,
		xml
	}
}
