namespace Jallavik.Cms.Search.Compatibility
{
    public abstract class TermVisitor
    {
        /// <summary>
        /// Visit a Term
        /// </summary>
        /// <param name="term">The term to visit</param>
        public abstract void Visit(Term term);

        /// <summary>
        /// Visit a TermCollection
        /// </summary>
        /// <param name="termCollection">The TermCollection</param>
        public abstract void Visit(TermCollection termCollection);

        /// <summary>
        /// Visit an AndOperator
        /// </summary>
        /// <param name="andOperator">The AndOperator</param>
        public abstract void Visit(AndOperator andOperator);

        /// <summary>
        /// Visit an OrOperator
        /// </summary>
        /// <param name="orOperator">The OrOperator</param>
        public abstract void Visit(OrOperator orOperator);

        /// <summary>
        /// Visit an Operand
        /// </summary>
        /// <param name="operand">The Operand</param>
        public abstract void Visit(Operand operand);

        /// <summary>
        /// Visit a NotOperator
        /// </summary>
        /// <param name="notOperator">The NotOperator</param>
        public abstract void Visit(NotOperator notOperator);
    }
}
