namespace Jallavik.Cms.Search.Compatibility
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// An OR operator.
    /// </summary>
    public class OrOperator : Operator
    {
        /// <summary>
        /// The accept.
        /// </summary>
        /// <param name="visitor">
        /// The visitor.
        /// </param>
        public override void Accept(TermVisitor visitor)
        {
            // Dispatches to Visit(OrOperator) so visitors can rebuild both sides of the operator.
            visitor.Visit(this);
        }

        /// <summary>
        /// Convert the OR operator and its operands to an expression.
        /// </summary>
        /// <returns>
        /// The expression.
        /// </returns>
        public override Expression ToExpression()
        {
            // Left is converted before Right, so for "a OR b" the expression keeps a as the first
            // argument.
            return new OrExpression(this.Left.ToExpression(), this.Right.ToExpression());
        }
    }
}
