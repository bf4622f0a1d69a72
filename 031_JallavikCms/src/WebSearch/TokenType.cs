namespace Jallavik.Cms.WebSearch
{
    public enum TokenType
    {
		// We use negative values for invalid tokens
		InvalidCharacter = -1,

		/// <summary>
		/// Zero means no token. Valid tokens are positive and follow the order given.
		/// </summary>
		NoToken = 0,
		Or,
		And,
		Not,
		Near,
		Word,
		Any,
		Anonymous,
		LeftParenthesis,
		RightParenthesis,
		QuotedString,
		Property,
		RegularExpression,
		Stem,
		Weight,
		AndNot,
		EndOfFile
    }

}
