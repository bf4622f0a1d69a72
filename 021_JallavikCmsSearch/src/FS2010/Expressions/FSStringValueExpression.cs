/*
 * Wraps a string value as an expression node that only FS2010ExpressionVisitor can visit; Accept
 * dispatches to that visitor's own Visit overload and throws NotImplementedException for any other
 * visitor type.
 */
namespace Jallavik.Cms.Search.FS2010.Expressions
{
    using System;

    using Jallavik.Cms.Search.Expressions;

    public class FSStringValueExpression : ValueExpression<string>
    {
        public FSStringValueExpression(string value)
        {
            this.Value = value;
        }

        public override void Accept(ExpressionVisitor visitor)
        {
            FS2010ExpressionVisitor fsvisitor = visitor as FS2010ExpressionVisitor;
            if (fsvisitor == null)
            {
                throw new NotImplementedException("This expression is not implemented for your visitor.");
            }

            fsvisitor.Visit(this);
        }
    }
}
