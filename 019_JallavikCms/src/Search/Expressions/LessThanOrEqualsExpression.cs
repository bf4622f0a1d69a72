/*
 * Less-than-or-equal comparison node: the property sits on Left and the inclusive upper bound on
 * Right. Validation through ValidateComparisonExpression happens only in the (Expression,
 * Expression) constructor. The typed constructors wrap a long, double, DateTime or string in its
 * value expression directly, and no boolean overload is offered. Accept calls the visitor's
 * overload for this node type.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    ///     Represents expressions for less than or equals comparisons on a specified property
    /// </summary>
    [DataContract]
    [Serializable]
    public class LessThanOrEqualsExpression : BinaryExpression
    {
        #region Construction

        /// <summary>
        /// Leaves both operands unassigned.
        /// </summary>
        public LessThanOrEqualsExpression()
        {
        }

        public LessThanOrEqualsExpression(Expression left, Expression right)
        {
            // The pair is checked before Left and Right are assigned.
            ValidateComparisonExpression(left, right);

            Left = left;
            Right = right;
        }

        public LessThanOrEqualsExpression(IntegerPropertyExpression property, long value)
        {
            Left = property;
            Right = new IntegerValueExpression(value);
        }

        public LessThanOrEqualsExpression(DecimalPropertyExpression property, double value)
        {
            Left = property;
            Right = new DecimalValueExpression(value);
        }

        public LessThanOrEqualsExpression(DatePropertyExpression property, DateTime value)
        {
            Left = property;
            Right = new DateValueExpression(value);
        }

        /// <summary>
        /// For example, a string property with "M" stores a StringValueExpression holding "M" on
        /// Right.
        /// </summary>
        public LessThanOrEqualsExpression(StringPropertyExpression property, string value)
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
        ///     name &lt;= "Test"
        ///     date &lt;= "2010-02-10T06:49:49
        /// </remarks>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion Visitor
    }
}
