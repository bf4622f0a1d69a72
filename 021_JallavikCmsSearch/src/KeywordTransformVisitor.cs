/*
 * Rebuilds a query expression tree node by node, merging neighbouring keyword searches on the same
 * property into one multi-word keyword. Each Visit overload visits a node's children first and
 * reads each rebuilt child from Tree right after visiting it. It then sets Tree to a new node of
 * the same kind, so after a visit Tree holds the output for that subtree. The implicitAnd flag
 * decides whether AND pairs or OR pairs are merged. Scope nodes become equality tests on the scope
 * property.
 */
namespace Jallavik.Cms.Search
{
    using Jallavik.Cms.Search.Expressions;
    using Expression = Jallavik.Cms.Search.Expressions.Expression;

    internal class KeywordTransformVisitor : ExpressionVisitor
    {
        /// <summary>
        /// Holds the output of the most recent visit. Composite overloads must read it right after
        /// each child visit, because the next child visit overwrites it.
        /// </summary>
        internal Expression Tree { get; set; }

        private bool IsAndChain { get; set; }

        private string Phrase { get; set; }

        /// <summary>
        /// True merges keyword pairs joined by AND into mode And; false merges pairs joined by OR
        /// into mode Or.
        /// </summary>
        private bool ImplicitAnd { get; set; }

        public KeywordTransformVisitor(bool implicitAnd)
        {
            Tree = null;
            IsAndChain = !implicitAnd;
            Phrase = "";
            ImplicitAnd = implicitAnd;
        }

        /// <summary>
        /// Returns whatever the top-level node's visit leaves in Tree. Tree and Phrase keep their
        /// values between calls on the same instance.
        /// </summary>
        public Expression Transform(Expression expression)
        {
            Visit(expression);
            return Tree;
        }

        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(AndExpression expression)
        {
            expression.Left.Accept(this);
            // Kept in a local before the right side is visited, since that visit replaces Tree.
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            // With implicit AND, two keyword leaves on the same property collapse into one AND
            // keyword; "red" AND "car" becomes the phrase "red car". A mixed pair keeps the
            // AndExpression.
            if (ImplicitAnd && left is KeywordExpression && right is KeywordExpression
                && Equals((left as KeywordExpression).Property, (right as KeywordExpression).Property))
            {
                // The merge nests. For ("red" AND "car") AND "fast", the left side already comes
                // back as the keyword "red car", so the result is the keyword "red car fast". The
                // left keyword's own mode is not checked.
                Tree = new KeywordExpression((left as KeywordExpression).Property, (left as KeywordExpression).Phrase.Value + " " + (right as KeywordExpression).Phrase.Value, KeywordMode.And);
            }
            else
            {
                Tree = new AndExpression(left, right);
            }
        }

        public override void Visit(OrExpression expression)
        {
            expression.Left.Accept(this);
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            // The mirror of the AND case: only when AND is not implicit do two keyword leaves on
            // the same property under OR collapse into one OR keyword phrase.
            if (!ImplicitAnd && left is KeywordExpression && right is KeywordExpression
                && Equals((left as KeywordExpression).Property, (right as KeywordExpression).Property))
            {
                // Example with implicitAnd false: "red" OR "blue" on one property gives the Or
                // keyword "red blue". An OR whose sides name different properties stays an
                // OrExpression.
                Tree = new KeywordExpression((left as KeywordExpression).Property, (left as KeywordExpression).Phrase.Value + " " + (right as KeywordExpression).Phrase.Value, KeywordMode.Or);
            }
            else
            {
                Tree = new OrExpression(left, right);
            }
        }

        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(DecimalPropertyExpression expression)
        {
            // Property and value leaves are copied into new instances, so the output tree shares
            // none of these nodes with the input.
            Tree = new DecimalPropertyExpression(expression.Name);
        }

        public override void Visit(IntegerPropertyExpression expression)
        {
            Tree = new IntegerPropertyExpression(expression.Name);
        }

        public override void Visit(BooleanPropertyExpression expression)
        {
            Tree = new BooleanPropertyExpression(expression.Name);
        }

        public override void Visit(DatePropertyExpression expression)
        {
            Tree = new DatePropertyExpression(expression.Name);
        }

        public override void Visit(StringPropertyExpression expression)
        {
            Tree = new StringPropertyExpression(expression.Name);
        }

        public override void Visit(IntegerValueExpression expression)
        {
            Tree = new IntegerValueExpression(expression.Value);
        }

        public override void Visit(StringValueExpression expression)
        {
            Tree = new StringValueExpression(expression.Value);
        }

        public override void Visit(DecimalValueExpression expression)
        {
            Tree = new DecimalValueExpression(expression.Value);
        }

        public override void Visit(BooleanValueExpression expression)
        {
            Tree = new BooleanValueExpression(expression.Value);
        }

        public override void Visit(DateValueExpression expression)
        {
            Tree = new DateValueExpression(expression.Value);
        }

        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            Tree = new EqualsExpression(left, right);
        }

        public override void Visit(NotEqualsExpression expression)
        {
            expression.Left.Accept(this);
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            Tree = new NotEqualsExpression(left, right);
        }

        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            Tree = new LessThanExpression(left, right);
        }

        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            Tree = new GreaterThanExpression(left, right);
        }

        public override void Visit(NotExpression expression)
        {
            expression.Expression.Accept(this);
            var tree = Tree;

            Tree = new NotExpression(tree);
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            Tree = new GreaterThanOrEqualsExpression(left, right);
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            Tree = new LessThanOrEqualsExpression(left, right);
        }

        public override void Visit(IsNullExpression expression)
        {
            expression.Property.Accept(this);
            // The as cast gives null if the property's visit left something other than a
            // PropertyExpression, and that null is passed into the new node.
            var left = Tree as PropertyExpression;

            Tree = new IsNullExpression(left);
        }

        public override void Visit(IsNotNullExpression expression)
        {
            expression.Property.Accept(this);
            var left = Tree as PropertyExpression;

            Tree = new IsNotNullExpression(left);
        }

        public override void Visit(KeywordExpression expression)
        {
            Visit(expression.Phrase);
            // The direct cast throws InvalidCastException if the phrase's visit leaves anything
            // that is not a StringValueExpression.
            var newPhrase = (StringValueExpression)Tree;

            // Unlike the leaves, the property object is reused as it is, and the mode is carried
            // over unchanged.
            var keyword = new KeywordExpression(expression.Property, newPhrase.Value, expression.Mode);
            Tree = keyword;
            Phrase = newPhrase.Value;
        }

        public override void Visit(ContainsExpression expression)
        {
            Visit(expression.Phrase);
            var newPhrase = Tree;

            // Here the rebuilt phrase can be any expression. The property and forms are passed
            // through from the original node.
            var contains = new ContainsExpression(expression.Property, newPhrase, expression.Forms);
            Tree = contains;
        }

        public override void Visit(ScopeExpression expression)
        {
            // A scope becomes an equality test. Scope value X turns into
            // EqualsExpression(StringPropertyExpression(SearchType.ScopePropertyName), X), and X
            // is reused without being visited.
            var sp = new StringPropertyExpression(SearchType.ScopePropertyName);
            Tree = new EqualsExpression(sp, expression.Value);
        }

        public override void Visit(DefaultScopeExpression expression)
        {
            Tree = new DefaultScopeExpression();
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            Tree = new QuotedStringValueExpression(expression.Value);
        }

        public override void Visit(BoostExpression expression)
        {
            expression.Left.Accept(this);
            var left = Tree;

            expression.Right.Accept(this);
            var right = Tree;

            Tree = new BoostExpression(left, right);
        }
    }
}
