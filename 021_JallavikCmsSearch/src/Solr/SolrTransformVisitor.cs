namespace Jallavik.Cms.Search.Solr
{
    using System;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// The SOLR implementation of a visitor of a query expression tree to prepare the tree for conversion
    /// into a SOLR query data transfer object.
    /// </summary>
    public class SolrTransformVisitor : ExpressionVisitor
    {
        #region Public Properties

        /// <summary>
        /// Gets or sets the transformed expression tree.
        /// </summary>
        /// <value>The transformed expression tree.</value>
        public Expression Tree
        {
            get;
            set;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Transforms the tree by visiting the specified <see cref="Expression"/> expression.
        /// </summary>
        /// <param name="expression">The expression.</param>
        public void Transform(Expression expression)
        {
            this.Visit(expression);
        }

        /// <summary>
        /// Visits the specified <see cref="Expression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="AndExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(AndExpression expression)
        {
            expression.Left.Accept(this);

            var left = this.Tree;

            expression.Right.Accept(this);

            var right = this.Tree;

            if (left is NotExpression && right is NotExpression)
            {
                this.Tree = new NotExpression(new OrExpression(((NotExpression)left).Expression, ((NotExpression)right).Expression));
            }
            else
            {
                this.Tree = new AndExpression(left, right);
            }
        }

        /// <summary>
        /// Visits the specified <see cref="BoostExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(BoostExpression expression)
        {
            expression.Left.Accept(this);

            var left = this.Tree;

            expression.Right.Accept(this);

            var right = this.Tree;

            this.Tree = new BoostExpression(left, right);
        }

        /// <summary>
        /// Visits the specified <see cref="OrExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(OrExpression expression)
        {
            expression.Left.Accept(this);

            var left = this.Tree;

            expression.Right.Accept(this);

            var right = this.Tree;

            if (left is NotExpression && right is NotExpression)
            {
                this.Tree = new NotExpression(new AndExpression(((NotExpression)left).Expression, ((NotExpression)right).Expression));
            }
            else
            {
                this.Tree = new OrExpression(left, right);
            }
        }

        /// <summary>
        /// Visits the specified <see cref="PropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="DecimalPropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DecimalPropertyExpression expression)
        {
            this.Tree = new DecimalPropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="IntegerPropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IntegerPropertyExpression expression)
        {
            this.Tree = new IntegerPropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="BooleanPropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(BooleanPropertyExpression expression)
        {
            this.Tree = new BooleanPropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="DatePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DatePropertyExpression expression)
        {
            this.Tree = new DatePropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="StringPropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(StringPropertyExpression expression)
        {
            this.Tree = new StringPropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="IntegerValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IntegerValueExpression expression)
        {
            this.Tree = new IntegerValueExpression(expression.Value);
        }

        /// <summary>
        /// Visits the specified <see cref="StringValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(StringValueExpression expression)
        {
            this.Tree = new StringValueExpression(expression.Value);
        }

        /// <summary>
        /// Visits the specified <see cref="DecimalValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DecimalValueExpression expression)
        {
            this.Tree = new DecimalValueExpression(expression.Value);
        }

        /// <summary>
        /// Visits the specified <see cref="BooleanValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(BooleanValueExpression expression)
        {
            this.Tree = new BooleanValueExpression(expression.Value);
        }

        /// <summary>
        /// Visits the specified <see cref="DateValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DateValueExpression expression)
        {
            this.Tree = new DateValueExpression(expression.Value);
        }

        /// <summary>
        /// Visits the specified <see cref="EqualsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);

            Expression left;

            if (this.Tree is StringPropertyExpression)
            {
                var propertyName = this.Tree as StringPropertyExpression;

                if (propertyName.Category == PropertyCategory.MetadataSingleValue)
                {
                    left = SearchSolrProperty.CreateExactStringProperty(propertyName);
                }
                else
                {
                    left = SearchSolrProperty.CreateExactStringProperty(propertyName.AsMultiValue());
                }
            }
            else if (this.Tree is StringMultiValuePropertyExpression)
            {
                left = SearchSolrProperty.CreateExactStringProperty(this.Tree as StringMultiValuePropertyExpression);
            }
            else
            {
                left = this.Tree;
            }

            expression.Right.Accept(this);

            var right = this.Tree;

            this.Tree = new EqualsExpression(left, right);
        }

        /// <summary>
        /// Visits the specified <see cref="NotEqualsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(NotEqualsExpression expression)
        {
            expression.Left.Accept(this);

            var left = this.Tree;

            expression.Right.Accept(this);

            var right = this.Tree;

            this.Tree = new NotExpression(new EqualsExpression(left, right));
        }

        /// <summary>
        /// Visits the specified <see cref="LessThanExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);

            var left = this.Tree;

            expression.Right.Accept(this);

            var right = this.Tree;

            this.Tree = new LessThanExpression(left, right);
        }

        /// <summary>
        /// Visits the specified <see cref="GreaterThanExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);

            var left = this.Tree;

            expression.Right.Accept(this);

            var right = this.Tree;

            this.Tree = new GreaterThanExpression(left, right);
        }

        /// <summary>
        /// Visits the specified <see cref="NotExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(NotExpression expression)
        {
            expression.Expression.Accept(this);

            var exp = this.Tree;

            // no need for a double negative here
            if (exp is NotExpression)
            {
                this.Tree = ((NotExpression)exp).Expression;
                return;
            }

            this.Tree = new NotExpression(exp);
        }

        /// <summary>
        /// Visits the specified <see cref="GreaterThanOrEqualsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);

            var left = this.Tree;

            expression.Right.Accept(this);

            var right = this.Tree;

            this.Tree = new GreaterThanOrEqualsExpression(left, right);
        }

        /// <summary>
        /// Visits the specified <see cref="LessThanOrEqualsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);

            var left = this.Tree;

            expression.Right.Accept(this);

            var right = this.Tree;

            this.Tree = new LessThanOrEqualsExpression(left, right);
        }

        /// <summary>
        /// Visits the specified <see cref="IsNullExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IsNullExpression expression)
        {
            expression.Property.Accept(this);

            var property = this.Tree as PropertyExpression;

            this.Tree = new IsNullExpression(property);
        }

        /// <summary>
        /// Visits the specified <see cref="IsNotNullExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IsNotNullExpression expression)
        {
            expression.Property.Accept(this);

            var property = this.Tree as PropertyExpression;

            this.Tree = new IsNotNullExpression(property);
        }

        /// <summary>
        /// Visits the specified <see cref="KeywordExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(KeywordExpression expression)
        {
            if (expression.Property == null)
            {
                this.Visit(SearchSolrProperty.Default);
            }
            else
            {
                this.Visit(expression.Property);
            }

            var property = this.Tree as PropertyExpression;

            this.Visit(expression.Phrase);

            var phrase = (ValueExpression<string>)this.Tree;

            Expression result = new KeywordExpression(property, phrase.Value, expression.Mode);

            this.Tree = result;
        }

        /// <summary>
        /// Visits the specified <see cref="ContainsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(ContainsExpression expression)
        {
            if (expression.Property == null)
            {
                this.Visit(SearchSolrProperty.Default);
            }
            else
            {
                this.Visit(expression.Property);
            }

            var property = this.Tree as PropertyExpression;

            this.Visit(expression.Phrase);

            var phrase = this.Tree;

            Expression result = new ContainsExpression(property, phrase);

            this.Tree = result;
        }

        /// <summary>
        /// Visits the specified <see cref="ScopeExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(ScopeExpression expression)
        {
            // Scoping by id is not supported by the SOLR provider.
            throw new NotSupportedException("The 'ScopeExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Visits the specified <see cref="DefaultScopeExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DefaultScopeExpression expression)
        {
            throw new NotSupportedException("The 'DefaultScopeExpression' is not supported by this provider.");
        }
        
        /// <summary>
        /// Visits the specified <see cref="QuotedStringValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(QuotedStringValueExpression expression)
        {
            this.Tree = new QuotedStringValueExpression(expression.Value);
        }

        /// <summary>
        /// Visits the specified <see cref="BooleanMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(BooleanMultiValuePropertyExpression expression)
        {
            this.Tree = new BooleanMultiValuePropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="DateMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DateMultiValuePropertyExpression expression)
        {
            this.Tree = new DateMultiValuePropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="DecimalMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DecimalMultiValuePropertyExpression expression)
        {
            this.Tree = new DecimalMultiValuePropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="IntegerMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IntegerMultiValuePropertyExpression expression)
        {
            this.Tree = new IntegerMultiValuePropertyExpression(expression.Name);
        }

        /// <summary>
        /// Visits the specified <see cref="StringMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(StringMultiValuePropertyExpression expression)
        {
            this.Tree = new StringMultiValuePropertyExpression(expression.Name);
        }

        #endregion
    }
}
