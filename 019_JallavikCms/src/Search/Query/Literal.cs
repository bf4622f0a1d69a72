using System;

namespace Jallavik.Cms.Search.Query
{
    /// <summary>
    /// Represents a literal token (or phrase) in code.
    /// </summary>
    /// <example>
    /// literal: "Jallavik CMS400"
    /// word: compiler 
    /// </example>
    [Serializable]
    public class Literal : Token
    {
        /// <summary>
        /// Gets the phrase.
        /// </summary>
        /// <value>The phrase.</value>
        public String Phrase { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Literal"/> class.
        /// </summary>
        /// <param name="phrase">The phrase of tokens.</param>
        public Literal(String phrase)
            : base(Tag.Literal)
        {
            // The phrase is kept as given; the quoting that marks it as a literal does not reach
            // this constructor.
            this.Phrase = phrase;
        }

        /// <summary>
        /// Returns a <see cref="System.String"/> that represents the phrase of Word objects.
        /// </summary>
        /// <returns>A <see cref="System.String"/> that represents the phrase of these words.</returns>
        public override string ToString()
        {
            // ToString returns the bare phrase, and null if the phrase is null.
            return this.Phrase;
        }
    }
}
