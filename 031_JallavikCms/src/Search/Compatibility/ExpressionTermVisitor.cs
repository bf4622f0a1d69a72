/*
 * Visitor over the search term tree whose six Visit overloads each throw NotSupportedException.
 * Handing it to a term's Accept fails on the first dispatch that reaches it. It keeps no state and
 * produces no result.
 */
using System;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Compatibility
{
    public class ExpressionTermVisitor : TermVisitor
    {
        public override void Visit(Term term)
        {
            throw new NotSupportedException();
        }

        public override void Visit(TermCollection termCollection)
        {
            throw new NotSupportedException();
        }

        public override void Visit(AndOperator andOperator)
        {
            throw new NotSupportedException();
        }

        public override void Visit(OrOperator orOperator)
        {
            throw new NotSupportedException();
        }

        public override void Visit(Operand operand)
        {
            throw new NotSupportedException();
        }

        public override void Visit(NotOperator notOperator)
        {
            throw new NotSupportedException();
        }
    }
}
