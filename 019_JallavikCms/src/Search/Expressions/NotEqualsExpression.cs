/*
 * Inequality comparison node with a property on Left and the compared operand on Right. Like the
 * equality node, it has typed constructors for long, string, double, bool and DateTime, each
 * wrapping the raw value in its value expression without validation. Only the (Expression,
 * Expression) constructor runs ValidateComparisonExpression. Accept hands the node to the
 * visitor's NotEqualsExpression overload.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents expressions for not equal comparisons on a specified property
    /// </summary>
    [DataContract]
    [Serializable]
    public class NotEqualsExpression : BinaryExpression
    {
        #region Construction

        public NotEqualsExpression()
        {
        }

        public NotEqualsExpression(Expression left, Expression right)
        {
            // Operands are stored only after this check returns.
            ValidateComparisonExpression(left, right);

            Left = left;
            Right = right;
        }

        /// <summary>
        /// For example, an integer property with 0 yields Right as an IntegerValueExpression of 0.
        /// </summary>
        public NotEqualsExpression(IntegerPropertyExpression property, long value)
        {
            Left = property;
            Right = new IntegerValueExpression(value);
        }

        public NotEqualsExpression(StringPropertyExpression property, string value)
        {
            Left = property;
            Right = new StringValueExpression(value);
        }

        public NotEqualsExpression(DecimalPropertyExpression property, double value)
        {
            Left = property;
            Right = new DecimalValueExpression(value);
        }

        /// <summary>
        /// Booleans are accepted here, unlike the ordering comparisons. A value of false becomes a
        /// BooleanValueExpression holding false.
        /// </summary>
        public NotEqualsExpression(BooleanPropertyExpression property, bool value)
        {
            Left = property;
            Right = new BooleanValueExpression(value);
        }

        public NotEqualsExpression(DatePropertyExpression property, DateTime value)
        {
            Left = property;
            Right = new DateValueExpression(value);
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
        ///     Formats:
        ///     name != "Test"
        ///     date != "2010-02-10T06:49:41"
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
