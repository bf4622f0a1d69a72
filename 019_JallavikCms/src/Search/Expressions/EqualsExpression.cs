/*
 * Equality comparison node that holds a property on Left and the compared operand on Right. The
 * general constructor first runs the base class's ValidateComparisonExpression on the pair. Each
 * typed constructor instead pairs a property with the matching value expression for a raw long,
 * string, double, bool or DateTime, without that check. Accept passes the node to the visitor's
 * Visit overload for EqualsExpression.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents expressions for equal comparisons on a specified property
    /// </summary>
    [DataContract]
    [Serializable]
    public class EqualsExpression : BinaryExpression
    {
        #region Construction

        /// <summary>
        /// Leaves Left and Right unassigned.
        /// </summary>
        public EqualsExpression()
        {
        }

        public EqualsExpression(Expression left, Expression right)
        {
            // Validation comes before assignment, so the operands are stored only after the check
            // returns.
            ValidateComparisonExpression(left, right);

            Left = left;
            Right = right;
        }

        /// <summary>
        /// For example, with an integer property and 5, Right becomes an IntegerValueExpression
        /// holding 5.
        /// </summary>
        public EqualsExpression(IntegerPropertyExpression property, long value)
        {
            Left = property;
            Right = new IntegerValueExpression(value);
        }

        public EqualsExpression(StringPropertyExpression property, string value)
        {
            Left = property;
            Right = new StringValueExpression(value);
        }

        public EqualsExpression(DecimalPropertyExpression property, double value)
        {
            Left = property;
            Right = new DecimalValueExpression(value);
        }

        public EqualsExpression(BooleanPropertyExpression property, bool value)
        {
            Left = property;
            Right = new BooleanValueExpression(value);
        }

        public EqualsExpression(DatePropertyExpression property, DateTime value)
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
        ///     name == "Test"
        ///     date == "2010-02-10T06:50:03"
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
