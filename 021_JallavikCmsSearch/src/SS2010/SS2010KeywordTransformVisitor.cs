/*
 * Rebuilds a filter expression tree node by node into fresh copies and leaves the result in Tree;
 * when scopes are given, it first ANDs an OR group of them onto the input. Each overload for a
 * composite node visits its children in order, reading Tree after each visit, then sets Tree to a
 * new node of the same kind. Tree thus acts as the single return channel between visits. Scope
 * nodes become equality tests on a string property named scope, and the default scope takes the
 * content source name from the search settings. Not and NotEquals subtrees run with applySynonyms
 * switched off and then restored.
 */
using System.Collections.Generic;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.SS2010
{
    internal class SS2010KeywordTransformVisitor : ExpressionVisitor
    {
        private SearchServerSettingsData searchSettingsData;
        private List<SynonymSet> synonymSets;
        private List<ScopeExpression> scopes;
        /// <summary>
        /// Starts true and is cleared only while a negation or not-equals subtree is being visited.
        /// </summary>
        private bool applySynonyms;

        public SS2010KeywordTransformVisitor(int languageId)
            : this(null, languageId)
        {
        }

        /// <summary>
        /// The one-argument constructor passes null scopes; in that case Transform visits the
        /// expression without adding any scope group.
        /// </summary>
        public SS2010KeywordTransformVisitor(List<ScopeExpression> scopes, int languageId)
        {
            this.Tree = null;
            this.scopes = scopes;
            applySynonyms = true;

            var requestInfoProvider = ObjectFactory.GetRequestInfoProvider();
            requestInfoProvider.GetRequestInformation();

            var manager = new SearchServerSettingsManager();

            this.searchSettingsData = manager.GetItem();
            this.synonymSets = ObjectFactory.GetSynonyms().GetList(languageId);
        }

        internal Expression Tree { get; set; }

        /// <summary>
        /// Transform must run before Tree is read, because a fresh visitor starts with Tree null.
        /// </summary>
        public void Transform(Expression expression)
        {
            // Example: scopes a, b and c fold left into (a OR b) OR c. The input becomes input AND
            // that group before the visit, so the scope nodes are rewritten like any others.
            if (this.scopes != null && this.scopes.Count > 0)
            {
                Expression scopeExpression = null;

                foreach (ScopeExpression scope in this.scopes)
                {
                    if (scopeExpression == null)
                    {
                        scopeExpression = scope;
                    }
                    else
                    {
                        scopeExpression |= scope;
                    }
                }

                expression = expression.And(scopeExpression);
            }

            this.Visit(expression);
        }

        /// <summary>
        /// Dispatches to the overload for the node's concrete type through the node's Accept.
        /// </summary>
        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(AndExpression expression)
        {
            // The left result has to be captured before the right child is visited, because that
            // visit overwrites Tree.
            expression.Left.Accept(this);
            Expression lhs = this.Tree;

            expression.Right.Accept(this);
            Expression rhs = this.Tree;

            this.Tree = new AndExpression(lhs, rhs);
        }

        public override void Visit(OrExpression expression)
        {
            expression.Left.Accept(this);
            Expression lhs = this.Tree;

            expression.Right.Accept(this);
            Expression rhs = this.Tree;

            this.Tree = new OrExpression(lhs, rhs);
        }

        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(DecimalPropertyExpression expression)
        {
            this.Tree = new DecimalPropertyExpression(expression.Name);
        }

        public override void Visit(IntegerPropertyExpression expression)
        {
            this.Tree = new IntegerPropertyExpression(expression.Name);
        }

        public override void Visit(BooleanPropertyExpression expression)
        {
            this.Tree = new BooleanPropertyExpression(expression.Name);
        }

        public override void Visit(DatePropertyExpression expression)
        {
            this.Tree = new DatePropertyExpression(expression.Name);
        }

        public override void Visit(StringPropertyExpression expression)
        {
            this.Tree = new StringPropertyExpression(expression.Name);
        }

        public override void Visit(IntegerValueExpression expression)
        {
            this.Tree = new IntegerValueExpression(expression.Value);
        }

        public override void Visit(StringValueExpression expression)
        {
            this.Tree = new StringValueExpression(expression.Value);
        }

        public override void Visit(DecimalValueExpression expression)
        {
            this.Tree = new DecimalValueExpression(expression.Value);
        }

        public override void Visit(BooleanValueExpression expression)
        {
            this.Tree = new BooleanValueExpression(expression.Value);
        }

        public override void Visit(DateValueExpression expression)
        {
            this.Tree = new DateValueExpression(expression.Value);
        }

        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);
            Expression lhs = this.Tree;

            expression.Right.Accept(this);
            Expression rhs = this.Tree;

            this.Tree = new EqualsExpression(lhs, rhs);
        }

        public override void Visit(NotEqualsExpression expression)
        {
            // The previous value is saved rather than simply set back to true, so nested negations
            // restore the outer state. For instance, inside Not(a != b) the flag stays false until
            // the Not finishes.
            bool previous = applySynonyms;
            applySynonyms = false;

            expression.Left.Accept(this);
            Expression lhs = this.Tree;

            expression.Right.Accept(this);
            Expression rhs = this.Tree;

            this.Tree = new NotEqualsExpression(lhs, rhs);
            applySynonyms = previous;
        }

        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);
            Expression lhs = this.Tree;

            expression.Right.Accept(this);
            Expression rhs = this.Tree;

            this.Tree = new LessThanExpression(lhs, rhs);
        }

        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            Expression lhs = this.Tree;

            expression.Right.Accept(this);
            Expression rhs = this.Tree;

            this.Tree = new GreaterThanExpression(lhs, rhs);
        }

        public override void Visit(NotExpression expression)
        {
            bool previous = applySynonyms;
            applySynonyms = false;
            expression.Expression.Accept(this);
            var exp = this.Tree;

            this.Tree = new NotExpression(exp);
            applySynonyms = previous;
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            Expression lhs = this.Tree;

            expression.Right.Accept(this);
            Expression rhs = this.Tree;

            this.Tree = new GreaterThanOrEqualsExpression(lhs, rhs);
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            Expression lhs = this.Tree;

            expression.Right.Accept(this);
            Expression rhs = this.Tree;

            this.Tree = new LessThanOrEqualsExpression(lhs, rhs);
        }

        public override void Visit(IsNullExpression expression)
        {
            expression.Property.Accept(this);
            // The as-cast yields null if the rewritten property is not a PropertyExpression, and
            // that null is passed into the new node.
            var property = this.Tree as PropertyExpression;

            this.Tree = new IsNullExpression(property);
        }

        public override void Visit(IsNotNullExpression expression)
        {
            expression.Property.Accept(this);
            var property = this.Tree as PropertyExpression;

            this.Tree = new IsNotNullExpression(property);
        }

        public override void Visit(KeywordExpression expression)
        {
            PropertyExpression property = null;

            // A keyword without a property stays unbound, and its copy also has a null property.
            if (expression.Property != null)
            {
                this.Visit(expression.Property);
                property = this.Tree as PropertyExpression;
            }

            this.Visit(expression.Phrase);

            // The phrase must rewrite to a string value node, or this cast throws
            // InvalidCastException. Only its text and the original match mode are carried into the
            // new keyword.
            ValueExpression<string> phrase = (ValueExpression<string>)this.Tree;
            Expression k = new KeywordExpression(property, phrase.Value, expression.Mode);

            this.Tree = k;
        }

        public override void Visit(ContainsExpression expression)
        {
            PropertyExpression property = null;

            if (expression.Property != null)
            {
                this.Visit(expression.Property);
                property = this.Tree as PropertyExpression;
            }

            this.Visit(expression.Phrase);

            // Unlike a keyword phrase, the contains phrase is kept as whatever expression the
            // visit produced, with no cast.
            Expression phrase = this.Tree;
            Expression k = new ContainsExpression(property, phrase);

            this.Tree = k;
        }

        public override void Visit(ScopeExpression expression)
        {
            // Example: a scope with value docs becomes the equality scope = docs.
            var scope = new StringPropertyExpression("scope");
            this.Tree = new EqualsExpression(scope, expression.Value);
        }

        public override void Visit(DefaultScopeExpression expression)
        {
            var scope = new StringPropertyExpression("scope");
            // The default scope ignores its own value and uses ContentSourceName from the settings
            // loaded in the constructor.
            this.Tree = new EqualsExpression(scope, this.searchSettingsData.ContentSourceName);
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            this.Tree = new QuotedStringValueExpression(expression.Value);
        }
    }
}
