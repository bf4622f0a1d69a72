/*
 * Greater-than-or-equal comparison node: Left is the property and Right is the lower bound, which
 * is included. The (Expression, Expression) constructor validates the pair through
 * ValidateComparisonExpression first. The typed constructors build a value expression from a long,
 * double, DateTime or string directly and skip that check, and no boolean overload exists. Accept
 * calls the visitor's overload for this type.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents expressions for greater than or equals comparisons on a specified property
    /// </summary>
    [DataContract]
    [Serializable]
    public class GreaterThanOrEqualsExpression : BinaryExpression
    {
        #region Construction

        public GreaterThanOrEqualsExpression()
        {
        }

        public GreaterThanOrEqualsExpression(Expression left, Expression right)
        {
            // Left and Right are assigned only after validation returns.
            ValidateComparisonExpression(left, right);

            Left = left;
            Right = right;
        }

        /// <summary>
        /// For example, an integer property with 1000 stores an IntegerValueExpression of 1000,
        /// matching values from 1000 upward.
        /// </summary>
        public GreaterThanOrEqualsExpression(IntegerPropertyExpression property, long value)
        {
            Left = property;
            Right = new IntegerValueExpression(value);
        }

        public GreaterThanOrEqualsExpression(DecimalPropertyExpression property, double value)
        {
            Left = property;
            Right = new DecimalValueExpression(value);
        }

        public GreaterThanOrEqualsExpression(DatePropertyExpression property, DateTime value)
        {
            Left = property;
            Right = new DateValueExpression(value);
        }

        public GreaterThanOrEqualsExpression(StringPropertyExpression property, string value)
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
        ///     name >= "Test"
        ///     date >= "2010-02-10T06:50:21
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
