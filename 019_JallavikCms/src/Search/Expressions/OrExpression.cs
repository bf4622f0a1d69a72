using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents an Or conjunction for expressions
    /// </summary>
    [DataContract]
    [Serializable]
    public class OrExpression : BinaryExpression
    {
        #region Construction

        /// <summary>
        /// Unlike the comparison expressions, there is no validation, and null operands are
        /// accepted.
        /// </summary>
        public OrExpression(Expression left, Expression right)
        {
            Left = left;
            Right = right;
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
        ///     Format: A OR B
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
