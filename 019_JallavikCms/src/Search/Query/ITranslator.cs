using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Query
{
	/// <summary>
	/// Object that translates a <see cref="ParseTree"/> to an <see cref="Expression"/>
	/// </summary>
	public interface ITranslator
	{
		/// <summary>
		/// Translates the specified parse tree.
		/// </summary>
		/// <param name="parseTree">The parse tree.</param>
		/// <returns>Expression.</returns>
		Expression Translate(ParseTree parseTree);
	}
}
