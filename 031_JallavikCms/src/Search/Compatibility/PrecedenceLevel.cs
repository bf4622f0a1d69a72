/*
 * Working state for one term collection: its enumerator, pending operands and pending Or
 * operators.
 */
namespace Jallavik.Cms.Search.Compatibility
{
    using System.Collections.Generic;

    public class PrecedenceLevel
    {
        public List<Term>.Enumerator TermEnum;
        public Stack<Term> TermStack = new Stack<Term>();
        public Stack<Operator> OperatorStack = new Stack<Operator>();
    }
}
