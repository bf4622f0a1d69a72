using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Contains a quoted string returned from a search query.
    /// </summary>
    [DataContract]
    [Serializable]
    public class QuotedStringValueExpression : ValueExpression<string>
    {
        #region Construction

        /// <summary>
        /// The value is stored as given; the quoting is shown only as the visitor's output format.
        /// </summary>
        public QuotedStringValueExpression(string value)
        {
            Value = value;
        }

        #endregion Construction

        #region Visitor

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">
        ///     The visitor.
        /// </param>
        /// <remarks>
        ///     Format: "Value"
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
