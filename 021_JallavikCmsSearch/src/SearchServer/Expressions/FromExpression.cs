using System;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.SearchServer.Expressions
{
    /// <summary>
    /// Represents a T-SQL "FROM" statement restricting the scope of the selected data.
    /// </summary>
    /// <remarks>
    /// There is (at least) the following issue with this class:
    /// 
    /// DESIGN ISSUE: Only one FROM per expression would be allowed--it might be a nice idea to change this to allow
    /// multiple FROM clauses in one a comma separated list. Side note: The WhereExpression class also has this issue.
    ///
    /// The class itself accepts the tightly coupled class SearchServerExpressionVisitor.
    /// </remarks>
    internal class FromExpression : Expression
    {
        public WhereExpression WhereExpression { get; set; }

        public FromExpression()
        {
            WhereExpression = null;
        }

        /// <summary>
        /// Overloads are chosen at compile time. A visitor held as a plain ExpressionVisitor lands
        /// here and throws; only a reference typed as SearchServerExpressionVisitor reaches the
        /// overload below.
        /// </summary>
        public override void Accept(ExpressionVisitor visitor)
        {
            throw new NotImplementedException("This expression is not implemented for your visitor.");
        }

        public void Accept(SearchServerExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }
    }
}
