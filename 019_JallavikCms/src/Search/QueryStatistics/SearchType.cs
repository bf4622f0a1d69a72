using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Search.QueryStatistics
{
	/// <summary>
	/// Type of search.
	/// </summary>
	public enum SearchType
	{
		/// <summary>
		/// The none
		/// </summary>
		None,
		/// <summary>
		/// The basic
		/// </summary>
		Basic,
		/// <summary>
		/// The advanced
		/// </summary>
		Advanced,
		/// <summary>
		/// The XML search
		/// </summary>
		XmlSearch,
		/// <summary>
		/// A search of the web rather than of the site
		/// </summary>
		Web
	}
}
