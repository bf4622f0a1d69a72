namespace Jallavik.Cms.Search.Query
{
	/// <summary>
	/// Types of tags used in the query parser.
	/// </summary>
	public enum Tag
	{
		/// <summary>
		/// Conjugate word.
		/// </summary>
		Literal = 0,
		/// <summary>
		/// Single word.
		/// </summary>
		Word = 1,
		/// <summary>
		/// Operator.
		/// </summary>
		Operator = 2,
		/// <summary>
		/// No more tags.
		/// </summary>
		Empty = 3,
		/// <summary>
		/// The names the tokenizer and parser use: a plain word, a quoted phrase, the end of the text.
		/// </summary>
		String = Word,
		QuotedString = Literal,
		End = Empty,
		EOF = Empty
	}
}
