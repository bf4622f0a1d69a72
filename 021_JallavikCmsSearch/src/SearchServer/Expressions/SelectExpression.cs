/*
 * Holds the SELECT node of a full-text query, built by chained calls that return the same
 * instance. Select keeps the property set, From creates an empty FROM, Where attaches the WHERE to
 * that FROM, and OrderBy sets the ORDER BY.
 */
namespace Jallavik.Cms.Search.SearchServer.Expressions
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// The SELECT of a full-text query: the properties to return, its FROM (holding the WHERE tree)
    /// and its ORDER BY, put together as Select(properties).From().Where(tree).OrderBy(orders).
    /// </summary>
    internal class SelectExpression : Expression
    {
        private SelectExpression(HashSet<PropertyExpression> properties)
        {
            // The caller's set is kept by reference, so changes made to it afterwards are seen
            // here.
            this.Properties = properties;
        }

        public HashSet<PropertyExpression> Properties { get; private set; }

        public FromExpression FromExpression { get; private set; }

        public OrderByExpression OrderByExpression { get; private set; }

        public static SelectExpression Select(HashSet<PropertyExpression> properties)
        {
            return new SelectExpression(properties);
        }

        public SelectExpression From()
        {
            // Calling From a second time swaps in a fresh FROM and loses any WHERE attached
            // earlier.
            this.FromExpression = new FromExpression();
            return this;
        }

        public SelectExpression Where(Expression tree)
        {
            // From must come first, because until then FromExpression is null and this assignment
            // throws NullReferenceException.
            this.FromExpression.WhereExpression = new WhereExpression(tree);
            return this;
        }

        public SelectExpression OrderBy(List<OrderData> orders)
        {
            this.OrderByExpression = new OrderByExpression(orders);
            return this;
        }

        /// <summary>
        /// Overload choice follows the static type of the argument, so a
        /// SearchServerExpressionVisitor passed as ExpressionVisitor reaches this throwing
        /// override.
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
