using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a logical value of decimal.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DecimalValueExpression : ValueExpression<Double>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DecimalValueExpression"/> class.
        /// </summary>
        /// <param name="value">The value.</param>
        public DecimalValueExpression(double value)
        {
            // The value is stored as a double, which matches ValueExpression<double> in
            // ValidateComparisonExpression and BoostExpression.
            Value = value;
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
