/*
 * Root of the search term tree, with visitor dispatch and Expression conversion; Empty builds a
 * new EmptyTerm on each read.
 */
namespace Jallavik.Cms.Search.Compatibility
{
    using Jallavik.Cms.Search.Expressions;

    public abstract class Term
    {
        public abstract void Accept(TermVisitor visitor);
        public abstract Expression ToExpression();

        public static Term Empty
        {
            get { return new EmptyTerm(); }
        }
    }
}
