/*
 * Less-than comparison node whose Left is the property and whose Right is the upper bound, which
 * is excluded. The general constructor passes both operands through ValidateComparisonExpression
 * before storing them. The typed constructors take a long, double, DateTime or string and wrap it
 * in the matching value expression unvalidated, and there is no boolean overload. Accept sends the
 * node to the visitor's LessThanExpression overload.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents expressions for less than comparisons on a specified property
    /// </summary>
    [DataContract]
    [Serializable]
    public class LessThanExpression : BinaryExpression
    {
        #region Construction

        public LessThanExpression()
        {
        }

        public LessThanExpression(Expression left, Expression right)
        {
            // Runs before assignment, so the operands are set only after it returns.
            ValidateComparisonExpression(left, right);

            Left = left;
            Right = right;
        }

        public LessThanExpression(IntegerPropertyExpression property, long value)
        {
            Left = property;
            Right = new IntegerValueExpression(value);
        }

        public LessThanExpression(DecimalPropertyExpression property, double value)
        {
            Left = property;
            Right = new DecimalValueExpression(value);
        }

        /// <summary>
        /// For example, a date property with a DateTime stores a DateValueExpression on Right.
        /// </summary>
        public LessThanExpression(DatePropertyExpression property, DateTime value)
        {
            Left = property;
            Right = new DateValueExpression(value);
        }

        public LessThanExpression(StringPropertyExpression property, string value)
        {
            Left = property;
            Right = new StringValueExpression(value);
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
        ///     name &lt; "Test"
        ///     date &lt; "2010-02-10T06:49:57
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
