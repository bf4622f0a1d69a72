using System;

namespace Jallavik.Cms.Search.SearchServer.Expressions
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// Represents a string literal that supports inflectional forms.
    /// </summary>
    public class InflectionalStringValueExpression : ValueExpression<string>
    {
        /// <summary>
        /// Creates a new inflectional string value.
        /// </summary>
        /// <param name="value">The string value.</param>
        public InflectionalStringValueExpression(string value)
        {
            this.Value = value;
        }

        /// <summary>
        /// Dispatch checks the visitor's runtime type, so any other visitor gets
        /// NotImplementedException instead of the node being skipped silently.
        /// </summary>
        public override void Accept(ExpressionVisitor visitor)
        {
            SearchServerExpressionVisitor visitorImpl = visitor as SearchServerExpressionVisitor;

            if (visitorImpl == null)
            {
                throw new NotImplementedException("This expression is not implemented for your visitor.");
            }

            visitorImpl.Visit(this);
        }
    }
}
