namespace Jallavik.Cms.Search.Compatibility
{
    using System.Collections.Generic;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// A parenthesised group of WebSearch terms: operands and the operators between them, in the
    /// order they were given. The term visitors replace a group by the operator tree built from it.
    /// </summary>
    public class TermCollection : Term
    {
        public TermCollection()
        {
            this.Terms = new List<Term>();
        }

        /// <summary>
        /// Gets or sets the terms of the group.
        /// </summary>
        public List<Term> Terms { get; set; }

        public override void Accept(TermVisitor visitor)
        {
            visitor.Visit(this);
        }

        /// <summary>
        /// Once the operator passes have run, a group holds the one term built from it; that
        /// term's expression is the group's. An empty group has none.
        /// </summary>
        public override Expression ToExpression()
        {
            return this.Terms.Count > 0 ? this.Terms[0].ToExpression() : null;
        }
    }
}
