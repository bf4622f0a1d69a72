namespace Jallavik.Cms.Search.Expressions
{
	/// <summary>
	/// Enumeration of wordforms
	/// </summary>
	public enum WordForms
	{
		/// <summary>
		/// Limit searches to the exact spelling entered.
		/// </summary>
		Exact = 0,
		/// <summary>
		/// Any known alternate forms (Inflections) of the search term will be included in the results.
		/// </summary>
		Inflections = 1,
		/// <summary>
		/// Any known alternate synonyms of the search term will be included in the search results.
		/// </summary>
		Synonyms = 2,
		/// <summary>
		/// The names the providers use: Inflections, Synonyms (thesaurus expansion) and Exact (a phrase).
		/// </summary>
		Inflectional = Inflections,
		SynonymExansion = Synonyms,
		Thesaurus = Synonyms,
		Phrase = Exact
	}
}
