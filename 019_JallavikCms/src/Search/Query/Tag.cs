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
		Empty = 3
	}
}
