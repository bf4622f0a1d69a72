using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Xml.Serialization;

using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;


namespace Jallavik.Cms.Search
{
	/// <summary>
	/// Service contract that provide methods for working with SynonymSets
	/// </summary>
	[ServiceContract]
	public interface ISynonyms
	{
		/// <summary>
		/// Gets all synonyms.
		/// </summary>
		/// <param name="languageId">The language identifier.</param>
		/// <returns>List of SynonymSet.</returns>
		[OperationContract(Action = "GetList")]
		List<SynonymSet> GetList(int languageId);

		/// <summary>
		/// Gets the synonyms.
		/// </summary>
		/// <param name="id">The synonym ID.</param>
		/// <returns>The SynonymSet.</returns>
		[OperationContract(Action = "GetItem")]
		SynonymSet GetItem(Guid id);

		/// <summary>
		/// Updates the specified synonym set.
		/// </summary>
		/// <param name="data">The data.</param>
		[OperationContract(Action = "Update")]
		void Update(SynonymSet data);

		/// <summary>
		/// Updates the specified synonym sets.
		/// </summary>
		/// <param name="data">The data.</param>
		[OperationContract(Action = "UpdateList", Name = "UpdateList")]
		void Update(List<SynonymSet> data);

		/// <summary>
		/// Adds the specified synonym set.
		/// </summary>
		/// <param name="data">The data.</param>
		/// <returns>The newly added set of synonyms.</returns>
		[OperationContract(Action = "Add")]
		SynonymSet Add(SynonymSet data);


		/// <summary>
		/// Adds the specified synonym set.
		/// </summary>
		/// <param name="data">The data.</param>
		/// <returns>The newly added set of synonyms.</returns>
		[OperationContract(Action = "AddList", Name = "AddList")]
		List<SynonymSet> Add(List<SynonymSet> data);


		/// <summary>
		/// Deletes the specified synonym.
		/// </summary>
		/// <param name="id">The ID of the synonym set.</param>
		/// <param name="languageId">The ID of the language.</param>
		[OperationContract(Action = "Delete")]
		void Delete(Guid id, int languageId);

		/// <summary>
		/// Synchronizes the synonym table with the search engine.
		/// </summary>
		[OperationContract(Action = "Sync")]
		void Sync();
	}
}
