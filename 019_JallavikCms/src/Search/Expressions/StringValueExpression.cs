using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Contains a string returned from a search query.
    /// </summary>
    [DataContract]
    [Serializable]
    public class StringValueExpression : ValueExpression<string>
    {
        #region Construction

        /// <summary>
        /// A null value is stored as given.
        /// </summary>
        public StringValueExpression (string value)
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
        ///     Format: value
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
