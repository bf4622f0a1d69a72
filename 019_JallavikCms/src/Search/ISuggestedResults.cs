using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Xml.Serialization;

using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;


namespace Jallavik.Cms.Search
{
	/// <summary>
	/// Service contract that provide methods for working with SuggestedResults.
	/// </summary>
	[ServiceContract]
	public interface ISuggestedResults
	{
		/// <summary>
		/// Gets the list.
		/// </summary>
		/// <param name="loadPublishedOnly">if set to <c>true</c> will search only published entries, otherwise all entries.</param>
		/// <returns>List of suggestions</returns>
		[OperationContract(Action="Get")]
		List<SuggestedResultSet> GetList(bool loadPublishedOnly = true);

		/// <summary>
		/// Gets the specified suggestion.
		/// </summary>
		/// <param name="id">The suggestion ID.</param>
		/// <param name="loadPublishedOnly">if set to <c>true</c> will search only published entries, otherwise all entries.</param>
		/// <returns>Suggestion.</returns>
		[OperationContract(Action = "GetItem")]
		SuggestedResultSet GetItem(Guid id, bool loadPublishedOnly = true);

		/// <summary>
		/// Gets the specified suggestion.
		/// </summary>
		/// <param name="phrase">The phrase.</param>
		/// <param name="loadPublishedOnly">if set to <c>true</c> will search only published entries, otherwise all entries.</param>
		[OperationContract(Action = "GetItemByPhrase", Name = "GetItemByPhrase")]
		SuggestedResultSet GetItem(string phrase, bool loadPublishedOnly = true);

		/// <summary>
		/// Deletes the specified ID.
		/// </summary>
		/// <param name="id">The ID of the suggestion.</param>
		[OperationContract(Action = "Delete")]
		void Delete(Guid id);

		/// <summary>
		/// Adds the specified suggested result set.
		/// </summary>
		/// <param name="suggestedResultSet">The suggested result set.</param>
		/// <returns>The newly added suggestion.</returns>
		[OperationContract(Action = "Add")]
		SuggestedResultSet Add(SuggestedResultSet suggestedResultSet);

		/// <summary>
		/// Updates the specified suggested result set.
		/// </summary>
		/// <param name="suggestedResultSet">The suggested result set.</param>
		[OperationContract(Action = "Update")]
		void Update(SuggestedResultSet suggestedResultSet);
	}
}
