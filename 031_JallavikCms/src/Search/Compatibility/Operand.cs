namespace Jallavik.Cms.Search.Compatibility
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// A WebSearch operand.
    /// </summary>
    public class Operand : Term
    {
        /// <summary>
        /// Invoke given term visitor.
        /// </summary>
        /// <param name="visitor">
        /// The visitor instance.
        /// </param>
        public override void Accept(TermVisitor visitor)
        {
            // Double dispatch: the visitor's Visit(Operand) overload is chosen here, not the
            // generic Visit(Term).
            visitor.Visit(this);
        }

        /// <summary>
        /// Gets or sets the expression held by the operand.
        /// </summary>
        public Expression Expression { get; set; }

        /// <summary>
        /// Convert the term to an expression.
        /// </summary>
        /// <returns>
        /// The expression.
        /// </returns>
        public override Expression ToExpression()
        {
            // Returned as stored, with no conversion or copy; it is null if Expression was never
            // set.
            return this.Expression;
        }
    }
}
