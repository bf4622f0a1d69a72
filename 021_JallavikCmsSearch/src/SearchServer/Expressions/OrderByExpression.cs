using System;
using System.Collections.Generic;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.SearchServer.Expressions
{
    /// <summary>
    /// Represents a T-SQL "ORDER BY" statement that can be used indirectly (using ISort) or
    /// directly as a representation of a T-SQL ORDER BY statement.
    /// </summary>
    /// <remarks>
    /// The class itself accepts the tightly coupled class SearchServerExpressionVisitor.
    /// </remarks>
    internal class OrderByExpression : Expression
    {
        #region Public Members

        public List<OrderData> Orders { get; set; }

        #endregion

        #region Overridden

        /// <summary>
        /// Same compile-time overload rule as FromExpression: only a reference typed as
        /// SearchServerExpressionVisitor reaches Visit.
        /// </summary>
        public override void Accept(ExpressionVisitor visitor)
        {
            throw new NotImplementedException("This expression is not implemented for your visitor.");
        }

        public void Accept(SearchServerExpressionVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion

        #region Public Constructors

        /// <summary>
        /// A null list throws ArgumentNullException. An empty list is accepted, and the caller's
        /// list itself is kept as given.
        /// </summary>
        public OrderByExpression(List<OrderData> orders)
        {
            if (orders == null)
            {
                throw new ArgumentNullException("orders");
            }

            Orders = orders;
        }

        #endregion
    }
}
