using System.Collections.Generic;

namespace Jallavik.Cms.Search.Query
{
	/// <summary>
	/// Object that creates a <see cref="ParseTree"/>.
	/// </summary>
	public interface IParser
	{
		/// <summary>
		/// Parses the specified tokens.
		/// </summary>
		/// <param name="tokens">The tokens.</param>
		/// <returns>New ParseTree</returns>
		ParseTree Parse(IEnumerable<Token> tokens);
	}
}
