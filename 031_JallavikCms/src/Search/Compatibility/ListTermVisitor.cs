namespace Jallavik.Cms.Search.Compatibility
{
    using System.Collections.Generic;

    /// <summary>
    /// The list term visitor.
    /// </summary>
    public class ListTermVisitor : TermVisitor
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
        /// Gets or sets the term.
        /// </summary>
        public Term Term { get; set; }

        /// <summary>
        /// The list term visitor.
        /// </summary>
        /// <param name="termCollection">
        /// The term collection.
        /// </param>
        public ListTermVisitor(TermCollection termCollection)
        {
            // List<T>.Enumerator is a struct, so this field must stay non-readonly; otherwise each
            // MoveNext would act on a copy and never advance.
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
        /// Visits a <see cref="TermCollection"/>.  The last visited <see cref="Term"/> is stored and can be accessed by Term.
        /// </summary>
        /// <param name="termCollection">
        /// The <see cref="TermCollection"/> to visit.
        /// </param>
        public override void Visit(TermCollection termCollection)
        {
            // A nested collection gets its own visitor and enumerator, so its terms never advance
            // this visitor's enumerator.
            var tv = new ListTermVisitor(termCollection);
            tv.Start();

            // The collection is replaced by the single term built from it, so a parent operator
            // receives that term in place of the collection.
            this.term = tv.Term;
        }

        /// <summary>
        /// Visits an <see cref="OrOperator"/>, replacing its left and right operands with the last visited
        /// <see cref="Term"/> of each, then saving the operator as the last visited node.
        /// </summary>
        /// <param name="orOperator">
        /// The <see cref="OrOperator"/> to visit.
        /// </param>
        public override void Visit(OrOperator orOperator)
        {
            // Each side must be visited and assigned before the next, because this.term is shared
            // and is overwritten by every visit.
            orOperator.Left.Accept(this);
            orOperator.Left = this.term;

            orOperator.Right.Accept(this);
            orOperator.Right = this.term;

            this.term = orOperator;
        }

        /// <summary>
        /// Visits an <see cref="AndOperator"/>, replacing its left and right operands with the last visited
        /// <see cref="Term"/> of each, then saving the operator as the last visited node.
        /// </summary>
        /// <param name="andOperator">
        /// The <see cref="AndOperator"/> to visit.
        /// </param>
        public override void Visit(AndOperator andOperator)
        {
            // Same order as for OR: once the right side has been visited, this.term no longer
            // holds the left result.
            andOperator.Left.Accept(this);
            andOperator.Left = this.term;

            andOperator.Right.Accept(this);
            andOperator.Right = this.term;

            this.term = andOperator;
        }

        /// <summary>
        /// Visits an <see cref="Operand"/>, saving the node as the last visited node.
        /// </summary>
        /// <param name="operand">
        /// The <see cref="Operand"/> to visit.
        /// </param>
        public override void Visit(Operand operand)
        {
            this.term = operand;
        }

        /// <summary>
        /// Visits a <see cref="NotOperator"/>, replacing its operand with the last visited
        /// <see cref="Term"/> of it, then saving the operator as the last visited node.
        /// </summary>
        /// <param name="notOperator">
        /// The <see cref="NotOperator"/> to visit.
        /// </param>
        public override void Visit(NotOperator notOperator)
        {
            // After this, a NOT wrapping a collection holds the tree built from it rather than the
            // collection.
            notOperator.Operand.Accept(this);
            notOperator.Operand = this.term;
            this.term = notOperator;
        }

        /// <summary>
        /// The start.
        /// </summary>
        public void Start()
        {
            // Only the first term of the list is visited; an empty list leaves Term null.
            if (this.termEnumerator.MoveNext())
            {
                this.termEnumerator.Current.Accept(this);
            }

            this.Term = this.term;
        }
    }
}
