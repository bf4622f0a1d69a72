namespace Jallavik.Cms.Search.Compatibility
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// A NOT operator.
    /// </summary>
    public class NotOperator : Term
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NotOperator"/> class.
        /// </summary>
        public NotOperator()
        {
            // Defaults to Empty, not null, so ToString and ToExpression on a fresh operator still
            // reach an operand.
            this.Operand = Empty;
        }

        /// <summary>
        /// Gets or sets the operand.  Default is an empty operand.
        /// </summary>
        public Term Operand { get; set; }

        /// <summary>
        /// Override to string to return just this operator's operand prepended with (NOT.
        /// </summary>
        /// <returns>
        /// A string in the format "(NOT &lt;operand&gt;)" where operand is the string returned
        /// by its ToString() method.
        /// </returns>
        public override string ToString()
        {
            // With an operand whose ToString returns "x", this gives "(NOT x)"; the parentheses
            // keep the negation grouped when it is nested in a larger string.
            return string.Format("(NOT {0})", this.Operand.ToString());
        }

        /// <summary>
        /// The accept.
        /// </summary>
        /// <param name="visitor">
        /// The visitor.
        /// </param>
        public override void Accept(TermVisitor visitor)
        {
            // Dispatches to Visit(NotOperator), where the NOT visitor takes the following list
            // term as its operand.
            visitor.Visit(this);
        }

        /// <summary>
        /// Converts this operator to an expression.
        /// </summary>
        /// <returns>
        /// The expression.
        /// </returns>
        public override Expression ToExpression()
        {
            // The operand is converted first, so a NOT over an OR becomes a NotExpression wrapping
            // that OrExpression.
            return new NotExpression(this.Operand.ToExpression());
        }
    }
}
