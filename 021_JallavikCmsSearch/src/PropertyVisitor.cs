namespace Jallavik.Cms.Search
{
    using System.Collections.Generic;

    using Expressions;

    /// <summary>
    /// The property visitor.
    /// </summary>
    public class PropertyVisitor : ExpressionVisitor
    {
        /// <summary>
        /// The properties.
        /// </summary>
        private List<PropertyExpression> properties;

        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyVisitor"/> class.
        /// </summary>
        public PropertyVisitor()
        {
            // Properties accumulate across calls, so a second GetProperties call on the same
            // instance also returns the earlier results.
            this.properties = new List<PropertyExpression>();
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(BoostExpression expression)
        {
            // A boost walks both sides, so properties on either side are collected.
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The get properties.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        /// <returns>
        /// The list of property expressions.
        /// </returns>
        public List<PropertyExpression> GetProperties(Expression expression)
        {
            // Returns the visitor's own list, not a copy, so the caller sees later additions.
            expression.Accept(this);
            return this.properties;
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(AndExpression expression)
        {
            // Both operands are visited left then right, so properties are listed in the order
            // they appear in the expression.
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(OrExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(StringPropertyExpression expression)
        {
            // Every typed property expression, single- or multi-value, ends in AddProperty; value
            // expressions add nothing.
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(IntegerPropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(DecimalPropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(BooleanPropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(DatePropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(StringMultiValuePropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(IntegerMultiValuePropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(DecimalMultiValuePropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(BooleanMultiValuePropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(DateMultiValuePropertyExpression expression)
        {
            this.AddProperty(expression);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(IntegerValueExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(StringValueExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(QuotedStringValueExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(DecimalValueExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(BooleanValueExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(DateValueExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(EqualsExpression expression)
        {
            // Comparison nodes visit both sides because a property may sit on either side of the
            // operator.
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(NotEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(NotExpression expression)
        {
            // A negation adds nothing itself; only its inner expression is searched.
            expression.Expression.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(IsNullExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(IsNotNullExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(KeywordExpression expression)
        {
            // A keyword with no property only searches its phrase; the phrase may still contain
            // property expressions.
            if (expression.Property == null)
            {
                expression.Phrase.Accept(this);
                return;
            }

            expression.Property.Accept(this);
            expression.Phrase.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(ContainsExpression expression)
        {
            // Handled the same way as KeywordExpression: the property is optional, the phrase
            // always present.
            if (expression.Property == null)
            {
                expression.Phrase.Accept(this);
                return;
            }

            expression.Property.Accept(this);
            expression.Phrase.Accept(this);
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(ScopeExpression expression)
        {
        }

        /// <summary>
        /// The visit.
        /// </summary>
        /// <param name="expression">
        /// The expression.
        /// </param>
        public override void Visit(DefaultScopeExpression expression)
        {
        }

        /// <summary>
        /// The method add property.
        /// </summary>
        /// <param name="property">
        /// The property.
        /// </param>
        private void AddProperty(PropertyExpression property)
        {
            // Null entries are ignored, so the result never contains null.
            if (property == null)
            {
                return;
            }

            // Duplicates are judged by PropertyExpression equality, so a property used twice
            // appears once, at its first position.
            if (!this.properties.Contains(property))
            {
                this.properties.Add(property);
            }
        }
    }
}
