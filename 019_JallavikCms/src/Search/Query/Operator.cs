using System;

namespace Jallavik.Cms.Search.Query
{
    /// <summary>
    /// Represents a token in code.
    /// </summary>
    [Serializable]
    public class Operator : Token
    {
        /// <summary>
        /// Gets the lexeme.
        /// </summary>
        /// <value>The lexeme.</value>
        public String Value { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="Operator"/> class from the given tag.
        /// </summary>
        /// <param name="value">The name of the operator.</param>
        public Operator(String value)
            : base(Tag.Operator)
        {
            // The operator text is stored as given, with no check against a known set.
            this.Value = value;
        }

        /// <summary>
        /// Returns a string representation of the <see cref="Operator"/>.
        /// </summary>
        /// <returns>For debugging, gives operator value in "<see cref="Operator"/> form.</returns>
        public override string ToString()
        {
            // Still needed for debugging.
            return "<Operator, \"" + this.Value + "\">";
        }
    }
}
