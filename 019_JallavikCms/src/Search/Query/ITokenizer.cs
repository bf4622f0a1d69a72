using System.Collections.Generic;

namespace Jallavik.Cms.Search.Query
{
	/// <summary>
	/// Object that produces a set of <see cref="Token"/>s.
	/// </summary>
	public interface ITokenizer
	{
		/// <summary>
		/// Tokenizes the specified text.
		/// </summary>
		/// <param name="text">The text.</param>
		/// <returns>Set of tokens.</returns>
		IEnumerable<Token> Tokenize(string text);
	}
}
