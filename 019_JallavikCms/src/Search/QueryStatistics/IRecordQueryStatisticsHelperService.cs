using System.Globalization;
using System.Web;

namespace Jallavik.Cms.Search.QueryStatistics
{
	/// <summary>
	/// RecordQueryStatisticsHelperService
	/// </summary>
	public interface IRecordQueryStatisticsHelperService
	{
		/// <summary>
		/// Gets the user information.
		/// </summary>
		/// <returns>SearchUserInfo filled with the search user's information</returns>
		SearchUserInfo GetSearchUserInfo();
		/// <summary>
		/// Gets the content source data.
		/// </summary>
		/// <returns>ContentSourceData holding information about the host URL,
		/// the content DB, and the local content store</returns>
		ContentSourceData GetContentSourceData();

		/// <summary>
		/// Gets the search culture information.
		/// </summary>
		/// <returns>CultureInfo object pertaining to the behavior setting</returns>
		CultureInfo GetSearchCultureInfo();

		/// <summary>
		/// Gets the search culture.
		/// </summary>
		/// <param name="languageId">The language identifier.</param>
		/// <returns>search culture string based on the ID value.</returns>
		string GetSearchCulture(int languageId);

		/// <summary>
		/// Gets the quicklink val.
		/// </summary>
		/// <param name="quicklink">The quicklink.</param>
		/// <param name="siteId">The site identifier.</param>
		/// <returns>quicklink relative url.</returns>
		string GetRelativeQuickLink(string quicklink, long siteId);

		///  <summary>
		///  Publishes the statistics.
		///  </summary>
		///  <param name="statistics">The statistics.</param>
		///  <returns>PublishStatusResponse object</returns>
		PublishStatusResponse PublishStatistics(SearchStatistics statistics);
	}
}
