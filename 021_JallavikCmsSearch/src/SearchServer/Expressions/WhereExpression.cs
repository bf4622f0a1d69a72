/*
 * Holds the condition tree of a T-SQL WHERE clause as a node that only
 * SearchServerExpressionVisitor can visit; the general Accept overload always throws
 * NotImplementedException.
 */
using System;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.SearchServer.Expressions
{
    internal class WhereExpression : Expression
    {
        public Expression Tree { get; set; }

        public WhereExpression(Expression tree)
        {
            Tree = tree;
        }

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
