using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a logical value of boolean.
    /// </summary>
    [Serializable]
    [DataContract]
    public class BooleanValueExpression : ValueExpression<bool>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BooleanValueExpression"/> class.
        /// </summary>
        /// <param name="value">The value.</param>
        public BooleanValueExpression(bool value)
        {
            // The value is fixed at construction; the type parameter bool is one of those
            // ValidateComparisonExpression accepts.
            this.Value = value;
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(ExpressionVisitor visitor)
        {
            // This dispatches to the Visit overload that takes a BooleanValueExpression, not the
            // generic value form.
            visitor.Visit(this);
        }
    }
}
