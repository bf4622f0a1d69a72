/*
 * Pairs an expression with a weight that must be positive, and always stores that weight on Right
 * as a DecimalValueExpression. The two-expression constructor accepts a numeric string, an Int64
 * value or a double value. The other constructor takes a double directly.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a property weight expression.
    /// </summary>
    [Serializable]
    [DataContract]
    public class BoostExpression : BinaryExpression
    {		
    	public BoostExpression()
		{
		}

        public BoostExpression(Expression left, Expression right)
        {
            double weight = 0;
            // A string that parses as a double, such as "2.5", sets weight to 2.5 and skips the
            // type checks below. A string that does not parse falls through to those checks and
            // ends in the numeric-value exception.
            if (!(right is ValueExpression<string> && double.TryParse((right as ValueExpression<string>).Value, out weight)))
            {
                if (right is ValueExpression<Int64>)
                {
                    weight = (right as ValueExpression<Int64>).Value;
                }
                else if (right is ValueExpression<double>)
                {
                    weight = (right as ValueExpression<double>).Value;
                }
                else
                {
                    throw new System.InvalidOperationException("Parameter 'right' in a boost expression must be a numeric value.");
                }
            }

            // Zero and negative weights are rejected after conversion, so an Int64 0 or the string
            // "-1" throws here.
            if (weight <= 0)
            {
                throw new System.InvalidOperationException("Parameter 'right' in a boost expression must be greater than zero.");
            }

            this.Left = left;
            this.Right = new DecimalValueExpression(weight);
        }

        /// <summary>
        /// Applies the same positive-weight rule without any type conversion; Left is stored as
        /// given.
        /// </summary>
        public BoostExpression(Expression property, double value)
        {
            if (value <= 0)
            {
                throw new System.InvalidOperationException("Parameter 'right' in a boost expression must be greater than zero.");
            }

            this.Left = property;
            this.Right = new DecimalValueExpression(value);
        }
        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(ExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }
    }
}
