using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     The <see>KeywordExpression</see> class.
    /// </summary>
    [DataContract]
    [Serializable]
    public class KeywordExpression : Expression
    {
        /// <summary>
        /// Parameterless constructor for serializers; Phrase, Property and Mode keep their
        /// defaults.
        /// </summary>
        public KeywordExpression()
        {
        }

        /// <summary>
        /// Searches with no target property; Property stays null.
        /// </summary>
        public KeywordExpression(string phrase, KeywordMode mode = KeywordMode.ImplicitAnd)
            : this(null, phrase, mode)
        {
        }

        /// <summary>
        /// The phrase is always wrapped, even when null, so Phrase is never null after this
        /// constructor, though its Value can be.
        /// </summary>
        public KeywordExpression(PropertyExpression property, string phrase, KeywordMode mode = KeywordMode.ImplicitAnd)
        {
            Phrase = new StringValueExpression(phrase);
            Property = property;
            Mode = mode;
        }

        /// <summary>
        ///     Gets or sets the text value for a keyword expression.
        /// </summary>
        [DataMember]
        public StringValueExpression Phrase
        {
            get;  set;

        }

        /// <summary>
        ///     Gets or sets the mode that the keyword expression will be resolved to.
        /// </summary>
        [DataMember]
        public KeywordMode Mode { get; set; }

        /// <summary>
        ///     Gets or sets the property to specifically target when matching on a keyword query.
        /// </summary>
        [DataMember]
        public PropertyExpression Property { get; protected set; }

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">
        ///     The visitor.
        /// </param>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }
    }
}
