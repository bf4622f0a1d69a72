/*
 * Placeholder term that prints as "x" and throws NotSupportedException on both visiting and
 * expression conversion, so it cannot take part in either.
 */
using System;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Compatibility
{
    public class EmptyTerm : Term
    {
        public override string ToString()
        {
            return "x";
        }

        public override void Accept(TermVisitor visitor)
        {
            throw new NotSupportedException();
        }

        public override Expression ToExpression()
        {
            throw new NotSupportedException();
        }
    }
}
