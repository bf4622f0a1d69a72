/*
 * Rebuilds a flat term collection into a tree in which And binds tighter than Or. Each collection
 * gets a PrecedenceLevel on a stack. Operands go onto its term stack, And combines neighbours at
 * once, and Or waits on the operator stack until the collection ends. The tree lands in Result;
 * when another level is still open, it is also pushed there as one operand. Not terms are
 * rejected.
 */
namespace Jallavik.Cms.Search.Compatibility
{
    using System;
    using System.Collections.Generic;

    public class PrecendenceTermVisitor : TermVisitor
    {
        #region Fields

        private Stack<PrecedenceLevel> precedenceStack = new Stack<PrecedenceLevel>();

        #endregion

        #region Public Properties

        public Term Result { get; set; }

        #endregion

        #region Public Methods

        public override void Visit(Term term)
        {
            term.Accept(this);
        }

        public override void Visit(TermCollection termCollection)
        {
            // Reversing the list in place, which the caller also sees, lets the pops below yield
            // the original left and right order. Example: a OR b AND c is read as c, AND, b, OR, a
            // and ends as Or(a, And(b, c)).
            termCollection.Terms.Reverse();

            var precedenceLevel = new PrecedenceLevel { TermEnum = termCollection.Terms.GetEnumerator() };
            this.precedenceStack.Push(precedenceLevel);

            while (precedenceLevel.TermEnum.MoveNext())
            {
                precedenceLevel.TermEnum.Current.Accept(this);
            }

            while (precedenceLevel.OperatorStack.Count > 0)
            {
                precedenceLevel.OperatorStack.Pop();
                Term left = precedenceLevel.TermStack.Pop();
                Term right = precedenceLevel.TermStack.Pop();
                precedenceLevel.TermStack.Push(new OrOperator { Left = left, Right = right });
            }

            // An empty collection leaves the term stack empty, and this Pop throws.
            this.Result = precedenceLevel.TermStack.Pop();
            this.precedenceStack.Pop();

            if (this.precedenceStack.Count > 0)
            {
                this.precedenceStack.Peek().TermStack.Push(this.Result);
            }
        }

        public override void Visit(AndOperator andOperator)
        {
            PrecedenceLevel precedenceLevel = this.precedenceStack.Peek();

            // A trailing And with nothing after it is dropped.
            if (precedenceLevel.TermEnum.MoveNext())
            {
                precedenceLevel.TermEnum.Current.Accept(this);
                Term left = precedenceLevel.TermStack.Pop();
                Term right = precedenceLevel.TermStack.Pop();
                precedenceLevel.TermStack.Push(new AndOperator { Left = left, Right = right });
            }
        }

        public override void Visit(OrOperator orOperator)
        {
            PrecedenceLevel precedenceLevel = this.precedenceStack.Peek();
            precedenceLevel.OperatorStack.Push(orOperator);
        }

        public override void Visit(Operand operand)
        {
            PrecedenceLevel precedenceLevel = this.precedenceStack.Peek();
            precedenceLevel.TermStack.Push(operand);
        }

        public override void Visit(NotOperator notOperator)
        {
            throw new NotSupportedException();
        }
        #endregion
    }
}
