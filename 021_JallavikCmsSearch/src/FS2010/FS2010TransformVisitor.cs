/*
 * Builds a fresh copy of a search expression tree from the bottom up and turns scope nodes into
 * equality tests on a scope property. Every Visit overload leaves its result in Tree. Leaf nodes
 * are copied by name or value, and composite nodes visit each child, read Tree right after it, and
 * combine the saved results into a new node of the same kind. The constructor loads the search
 * server settings, whose content source name fills the default scope, and the synonym sets for the
 * given language. A caller runs Transform and then reads Tree.
 */
namespace Jallavik.Cms.Search.FS2010
{
    using System.Collections.Generic;

    using Jallavik.Cms.Search.Expressions;

    internal class FS2010TransformVisitor : ExpressionVisitor
    {
        /// <summary>
        /// Read only by the default scope case, for its ContentSourceName.
        /// </summary>
        private SearchServerSettingsData searchSettingsData;
        private List<SynonymSet> synonymSets;

        /// <summary>
        /// Starts true. NotEquals and Not turn it off while their operands are rebuilt and then put
        /// back the value they found.
        /// </summary>
        private bool applySynonyms;

        /// <summary>
        /// Holds the result of the most recent Visit. Each overload overwrites it, so it holds the
        /// whole copy only after Transform returns.
        /// </summary>
        internal Expression Tree { get; set; }

        public FS2010TransformVisitor(int languageId)
        {
            this.Tree = null;
            this.applySynonyms = true;

            ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            var settingsManger = new SearchServerSettingsManager();
            this.searchSettingsData = settingsManger.GetItem();

            // Loaded once per visitor, for the language ID passed in.
            this.synonymSets = ObjectFactory.GetSynonyms().GetList(languageId);
        }

        public void Transform(Expression expression)
        {
            // Calls Visit(Expression), which hands the node to its Accept to reach the overload
            // for its concrete type.
            this.Visit(expression);
        }

        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(AndExpression expression)
        {
            // transform left property expression
            expression.Left.Accept(this);
            // Tree must be read here, before visiting the right operand overwrites it.
            var left = this.Tree;

            // transform right property expression
            expression.Right.Accept(this);
            var right = this.Tree;

            this.Tree = new AndExpression(left, right);
        }

        public override void Visit(OrExpression expression)
        {
            // transform left property expression
            expression.Left.Accept(this);
            var left = this.Tree;

            // transform right property expression
            expression.Right.Accept(this);
            var right = this.Tree;

            this.Tree = new OrExpression(left, right);
        }

        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// Each property leaf becomes a new node of the same kind with the same name, and the value
        /// leaves below do the same with their value.
        /// </summary>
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

        /// <summary>
        /// Follows the same pattern as the logical nodes: rebuild the left operand, save it,
        /// rebuild the right operand, save it, then combine.
        /// </summary>
        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);
            var left = this.Tree;

            expression.Right.Accept(this);
            var right = this.Tree;

            this.Tree = new EqualsExpression(left, right);
        }

        public override void Visit(NotEqualsExpression expression)
        {
            // The old flag is saved rather than reset to true. A NotEquals nested under another
            // NotEquals or Not therefore leaves the outer setting off when it returns.
            bool oldValue = this.applySynonyms;
            this.applySynonyms = false;

            expression.Left.Accept(this);
            var left = this.Tree;

            expression.Right.Accept(this);
            var right = this.Tree;

            this.Tree = new NotEqualsExpression(left, right);

            this.applySynonyms = oldValue;
        }

        public override void Visit(LessThanExpression expression)
        {
            // transform left property expression
            expression.Left.Accept(this);
            var left = this.Tree;

            // transform right property expression
            expression.Right.Accept(this);
            var right = this.Tree;

            this.Tree = new LessThanExpression(left, right);
        }

        public override void Visit(GreaterThanExpression expression)
        {
            // transform left property expression
            expression.Left.Accept(this);
            var left = this.Tree;

            // transform right property expression
            expression.Right.Accept(this);
            var right = this.Tree;

            this.Tree = new GreaterThanExpression(left, right);
        }

        public override void Visit(NotExpression expression)
        {
            bool oldValue = this.applySynonyms;
            this.applySynonyms = false;

            // Not has a single operand, which is read from Tree right after it is rebuilt.
            expression.Expression.Accept(this);
            var unary = this.Tree;

            this.Tree = new NotExpression(unary);

            this.applySynonyms = oldValue;
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            // transform left property expression
            expression.Left.Accept(this);
            var left = this.Tree;

            // transform right property expression
            expression.Right.Accept(this);
            var right = this.Tree;

            this.Tree = new GreaterThanOrEqualsExpression(left, right);
        }

        public override void Visit(LessThanOrEqualsExpression expression) 
        {
            // transform left property expression
            expression.Left.Accept(this);
            var left = this.Tree;

            // transform right property expression
            expression.Right.Accept(this);
            var right = this.Tree;

            this.Tree = new LessThanOrEqualsExpression(left, right);
        }

        public override void Visit(IsNullExpression expression)
        {
            expression.Property.Accept(this);
            // The as cast gives null when the rebuilt operand is not a property node, and that
            // null goes into the new node.
            var left = this.Tree as PropertyExpression;

            this.Tree = new IsNullExpression(left);
        }

        public override void Visit(IsNotNullExpression expression)
        {
            expression.Property.Accept(this);
            var left = this.Tree as PropertyExpression;

            this.Tree = new IsNotNullExpression(left);
        }

        public override void Visit(KeywordExpression expression)
        {
            PropertyExpression property = null;

            if(expression.Property != null)
            {
                this.Visit(expression.Property);
                property = this.Tree as PropertyExpression;
            }

            this.Visit(expression.Phrase);
            // The rebuilt phrase must be a ValueExpression<string>, or this cast throws
            // InvalidCastException.
            var phrase = (ValueExpression<string>)this.Tree;

            // Only the phrase's string goes into the new keyword node, along with the original
            // Mode; a missing property stays null.
            Expression tree = new KeywordExpression(property, phrase.Value, expression.Mode);

            this.Tree = tree;
        }

        public override void Visit(ContainsExpression expression)
        {
            PropertyExpression property = null;

            if(expression.Property != null)
            {
                this.Visit(expression.Property);
                property = this.Tree as PropertyExpression;
            }

            this.Visit(expression.Phrase);
            var phrase = (ValueExpression<string>)this.Tree;

            // Unlike the keyword case, the rebuilt phrase node itself is kept.
            Expression tree = new ContainsExpression(property, phrase);

            this.Tree = tree;
        }

        public override void Visit(ScopeExpression expression)
        {
            StringPropertyExpression scopeExpression = new StringPropertyExpression("scope");
            // A scope becomes scope = value, with the value taken from the original node as is.
            this.Tree = new EqualsExpression(scopeExpression, expression.Value);
        }

        public override void Visit(DefaultScopeExpression expression)
        {
            StringPropertyExpression scopeExpression = new StringPropertyExpression("scope");
            // With no explicit scope, the scope value is the content source name from the settings
            // read in the constructor.
            this.Tree = new EqualsExpression(scopeExpression, this.searchSettingsData.ContentSourceName);
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            this.Tree = new QuotedStringValueExpression(expression.Value);
        }
    }
}
