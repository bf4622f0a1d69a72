/*
 * Binary search term joining Left and Right with logical and; converts both sides and combines
 * them in an AndExpression.
 */
namespace Jallavik.Cms.Search.Compatibility
{
    using Jallavik.Cms.Search.Expressions;

    public class AndOperator : Operator
    {
        public override void Accept(TermVisitor visitor)
        {
            visitor.Visit(this);
        }

        public override Expression ToExpression()
        {
            return new AndExpression(this.Left.ToExpression(), this.Right.ToExpression());
        }
    }
}
