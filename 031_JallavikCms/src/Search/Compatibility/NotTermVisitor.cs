namespace Jallavik.Cms.Search.Compatibility
{
    using System.Collections.Generic;

    /// <summary>
    /// The not term visitor.
    /// </summary>
    public class NotTermVisitor : TermVisitor
    {
        /// <summary>
        /// The term enumerator.
        /// </summary>
        private List<Term>.Enumerator termEnumerator;

        /// <summary>
        /// The term.
        /// </summary>
        private Term term;

        /// <summary>
        /// Gets or sets the term collection.
        /// </summary>
        public TermCollection TermCollection { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="NotTermVisitor"/> class.
        /// </summary>
        /// <param name="termCollection">
        /// The term collection.
        /// </param>
        public NotTermVisitor(TermCollection termCollection)
        {
            // Output goes to a new collection, so the input list is never changed while its
            // enumerator is live.
            this.TermCollection = new TermCollection();
            // Struct enumerator held in a non-readonly field so that MoveNext, called here and in
            // Visit(NotOperator), advances one shared position.
            this.termEnumerator = termCollection.Terms.GetEnumerator();
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="term">
        /// The term.
        /// </param>
        public override void Visit(Term term)
        {
            term.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="termCollection">
        /// The term collection.
        /// </param>
        public override void Visit(TermCollection termCollection)
        {
            var ntv = new NotTermVisitor(termCollection);
            ntv.Start();
            // A nested collection is replaced by a new collection with its own NOT terms already
            // attached.
            this.term = ntv.TermCollection;
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="andOperator">
        /// The and operator.
        /// </param>
        public override void Visit(AndOperator andOperator)
        {
            this.term = andOperator;
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="orOperator">
        /// The or operator.
        /// </param>
        public override void Visit(OrOperator orOperator)
        {
            this.term = orOperator;
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="operand">
        /// The operand.
        /// </param>
        public override void Visit(Operand operand)
        {
            this.term = operand;
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="notOperator">
        /// The not operator.
        /// </param>
        public override void Visit(NotOperator notOperator)
        {
            // This advances the same enumerator that Start uses, so the term after a NOT is
            // consumed and not added again, e.g. [a, NOT, b] becomes [a, (NOT b)].
            if (this.termEnumerator.MoveNext())
            {
                // The new NOT wraps the processed operand, the value that Accept leaves in
                // this.term.
                this.termEnumerator.Current.Accept(this);
                var temp = this.term;
                this.term = new NotOperator { Operand = temp };
            }
        }

        /// <summary>
        /// The start.
        /// </summary>
        public void Start()
        {
            // Exactly one term is added per pass, including the term built for a NOT and its
            // operand.
            while (this.termEnumerator.MoveNext())
            {
                this.termEnumerator.Current.Accept(this);
                this.TermCollection.Terms.Add(this.term);
            }
        }
    }
}
