using Jallavik.Cms.Common;

namespace Jallavik.Cms.Search.QueryStatistics
{
	/// <summary>
	/// Type of the result item
	/// </summary>
	public enum ResultItemType
	{
		/// <summary>
		/// The search result
		/// </summary>
		SearchResult,
		/// <summary>
		/// The suggested result
		/// </summary>
		SuggestedResult
	}
}
