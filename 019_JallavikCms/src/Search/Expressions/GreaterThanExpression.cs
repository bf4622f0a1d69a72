/*
 * Greater-than comparison node with a property on Left and the bound on Right. The general
 * constructor runs ValidateComparisonExpression before storing the pair. The typed constructors
 * wrap a long, double, DateTime or string in the matching value expression without validation, and
 * there is no boolean overload. Accept dispatches to the visitor's GreaterThanExpression overload.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents expressions for greater than comparisons on a specified property
    /// </summary>
    [DataContract]
    [Serializable]
    public class GreaterThanExpression : BinaryExpression
    {
        #region Construction

        public GreaterThanExpression()
        {
        }

        public GreaterThanExpression(Expression left, Expression right)
        {
            // Operands are stored only once this check returns.
            ValidateComparisonExpression(left, right);

            Left = left;
            Right = right;
        }

        public GreaterThanExpression(IntegerPropertyExpression property, long value)
        {
            Left = property;
            Right = new IntegerValueExpression(value);
        }

        /// <summary>
        /// For example, a decimal property with 2.5 gives Right a DecimalValueExpression holding
        /// 2.5.
        /// </summary>
        public GreaterThanExpression(DecimalPropertyExpression property, double value)
        {
            Left = property;
            Right = new DecimalValueExpression(value);
        }

        public GreaterThanExpression(DatePropertyExpression property, DateTime value)
        {
            Left = property;
            Right = new DateValueExpression(value);
        }

        /// <summary>
        /// Strings use the same ordering constructor shape as numbers and dates.
        /// </summary>
        public GreaterThanExpression(StringPropertyExpression property, string value)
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
        ///     name > "Test"
        ///     date > "2010-02-10T06:50:15
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
