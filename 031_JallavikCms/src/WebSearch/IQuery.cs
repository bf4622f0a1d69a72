namespace Jallavik.Cms.WebSearch
{
	/// <summary>
	/// Parsed query. Provider will need to know how to work with this type of query.
	/// </summary>
	public interface IQuery
	{
			/// <summary>
			/// This method is used to generate the query results. It will be called once
			/// at the beginning and again any time a 'next' link is followed or the number of
			/// rows per page is changed.
			/// </summary>
			/// <returns></returns>
			string GetCommand();

			/// <summary>
			/// Main select text, which the query object may rewrite after it is built from Typed
			/// and Text.
			/// </summary>
			string SelectStatement{get;set;}

			/// <summary>
			/// This method is used to generate the query results count.
			/// </summary>
			string SelectCountStatement{get;}

			/// <summary>
			/// This is used for sorting functionality
			/// </summary>
			string OrderByStatement{get;}

		//=============================================================
		//	The WebSearchEngine will construct an IQuery object based on the
        //  following two properties. It is up to that object to make any changes to it's
        //  SelectStatement etc. The WebSearchEngine will use the properties when constructing
        //  the default object.
        //=============================================================

		/// <summary>
		/// This will be the privateTyped and publicTyped field that users will pass in.
		/// This will be parsed by the engine
		/// </summary>
		string Typed{set;get;}	

		/// <summary>
		/// This will be the privateText and publicText field that users will filter by.
		/// It is parsed by the engine into an IQuery object and stored in the Typed property.
		/// </summary>
		string Text{set;get;}

		/// <summary>
		/// PrivateSearch determines if the search is on the user's personal folder or the
		/// public folder.
		/// </summary>
		bool PrivateSearch{set;get;}

			/// <summary>
			/// This method is called by the WebSearchEngine passing the request data to prepare
			/// the Select count and statement for that engine.
			/// </summary>
			/// <param name="requestData"></param>
		void MakeProviderDataForQuery(SearchData.SearchRequestData requestData);

		/// <summary>
		/// Used the the engine to retrieve the base string query
		/// </summary>
		/// <returns></returns>
		string GetTyped();
	}
}
