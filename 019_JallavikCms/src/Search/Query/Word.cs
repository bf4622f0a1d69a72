using System;

namespace Jallavik.Cms.Search.Query
{
    /// <summary>
    /// Represents a token in code.
    /// </summary>
    [Serializable]
    public class Word : Token
    {
        /// <summary>
        /// Gets the lexeme.
        /// </summary>
        /// <value>The lexeme.</value>
        public String Lexeme { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Word"/> class.
        /// </summary>
        /// <param name="lexeme">The lexeme.</param>
        public Word(String lexeme)
            : base(Tag.Word)
        {
            // The lexeme is stored as given and returned by ToString, so a null lexeme yields null
            // from ToString.
            this.Lexeme = lexeme;
        }

        /// <summary>
        /// Returns a <see cref="System.String"/> that represents the Lexeme of Word objects.
        /// </summary>
        /// <returns>A <see cref="System.String"/> that represents the Lexeme of Word objects.</returns>
        public override string ToString()
        {
            return this.Lexeme;
        }
    }
}
