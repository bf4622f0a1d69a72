using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a logical value of DateTime.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DateValueExpression : ValueExpression<DateTime>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DateValueExpression"/> class.
        /// </summary>
        /// <param name="value">The value.</param>
        public DateValueExpression(DateTime value)
        {
            // DateTime is one of the value types ValidateComparisonExpression accepts.
            this.Value = value;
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
