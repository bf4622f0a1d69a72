namespace Jallavik.Cms.Search.Compatibility
{
    using System.Collections.Generic;

    public class OrTermVisitor : TermVisitor
    {
        private List<Term>.Enumerator termEnumerator;
        private Term term;

        /// <summary>
        /// Gets or sets the TermCollection
        /// </summary>
        public TermCollection TermCollection { get; set; }

        /// <summary>
        /// Initializes a new instance of the OrTermVisitor class
        /// </summary>
        /// <param name="termCollection">The TermCollection to visit</param>
        public OrTermVisitor(TermCollection termCollection)
        {
            this.TermCollection = new TermCollection { Terms = new List<Term>() };
            this.termEnumerator = termCollection.Terms.GetEnumerator();
        }

        /// <summary>
        /// Visit Term
        /// </summary>
        /// <param name="term">The term to visit</param>
        public override void Visit(Term term)
        {
            term.Accept(this);
        }

        /// <summary>
        /// Visit the Term Collection
        /// </summary>
        /// <param name="termCollection">The term collection to visit</param>
        public override void Visit(TermCollection termCollection)
        {
            var term = new OrTermVisitor(termCollection);
            term.Start();
            this.term = term.TermCollection;
        }

        /// <summary>
        /// Visit OrOperator
        /// </summary>
        /// <param name="orOperator">The OrOperator to visit</param>
        public override void Visit(OrOperator orOperator)
        {
            Term left = this.term;
            if (this.TermCollection.Terms.Count > 0 && this.termEnumerator.MoveNext())
            {
                this.termEnumerator.Current.Accept(this);
                Term right = this.term;
                this.term = new OrOperator { Left = left, Right = right };
                this.TermCollection.Terms.RemoveAt(this.TermCollection.Terms.Count - 1);
            }
            else
            {
                this.term = orOperator;
            }
        }

        /// <summary>
        /// Visit AndOperator
        /// </summary>
        /// <param name="andOperator">The AndOperator to visit</param>
        public override void Visit(AndOperator andOperator)
        {
            andOperator.Left.Accept(this);
            andOperator.Left = this.term;
            andOperator.Right.Accept(this);
            andOperator.Right = this.term;
            this.term = andOperator;
        }

        /// <summary>
        /// Visit an Operand.
        /// </summary>
        /// <param name="operand">The Operand to visit.</param>
        public override void Visit(Operand operand)
        {
            this.term = operand;
        }

        /// <summary>
        /// Visit NotOperator
        /// </summary>
        /// <param name="notOperator">The NotOperator to visit</param>
        public override void Visit(NotOperator notOperator)
        {
            notOperator.Operand.Accept(this);
            notOperator.Operand = this.term;
            this.term = notOperator;
        }

        /// <summary>
        /// Start Or Precedence handling.
        /// </summary>
        public void Start()
        {
            while (this.termEnumerator.MoveNext())
            {
                this.termEnumerator.Current.Accept(this);
                this.TermCollection.Terms.Add(this.term);
            }
        }
    }
}
