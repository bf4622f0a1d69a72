using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents a not expression e.g. NOT (A AND B)
    /// </summary>
    [DataContract]
    [Serializable]
    public class NotExpression : Expression
    {
        #region Construction

        /// <summary>
        /// Stores the operand without a null check.
        /// </summary>
        public NotExpression(Expression expression)
        {
            Expression = expression;
        }

        #endregion Construction

        #region Public Properties

        [DataMember]
        public Expression Expression { get; set; }

        #endregion Public Properties

        #region Visitor

        /// <summary>
        ///     Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">
        ///     The visitor.
        /// </param>
        /// <remarks>
        ///     Format: NOT (expressions)
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
