using System;

namespace Jallavik.Cms.Search.Query
{
    /// <summary>
    /// Represents a token in code.
    /// </summary>
    [Serializable]
    public class Token
    {
        /// <summary>
        /// Gets the type.
        /// </summary>
        /// <value>The type.</value>
        public Tag Type { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Token"/> class from the given tag.
        /// </summary>
        /// <param name="type">The type of tag.</param>
        public Token(Tag type)
        {
            // The tag is set once; subclasses pass a fixed Tag, so the type cannot change after
            // construction.
            this.Type = type;
        }

        /// <summary>
        /// Returns a string representation of the <see cref="Token"/>.
        /// </summary>
        /// <returns>
        /// For debugging, gives the tag name.
        /// </returns>
        public override string ToString()
        {
            // Still needed for debugging.
            return this.Type.ToString();
        }
    }
}
