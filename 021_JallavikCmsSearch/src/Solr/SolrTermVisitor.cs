namespace Jallavik.Cms.Search.Solr
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// The SOLR implementation of a visitor of a query expression tree to determine the collection of
    /// search terms to use for determining which parts of the result text to highlight.
    /// </summary>
    public class SolrTermVisitor : ExpressionVisitor
    {
        #region Private Fields

        /// <summary>
        /// The list of terms being collected from the expression tree.
        /// </summary>
        private List<string> terms;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="SolrTermVisitor"/> class.
        /// </summary>
        public SolrTermVisitor() : base()
        {
            this.terms = new List<string>();
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns the list of text terms used for searching from a parsed expression tree.
        /// </summary>
        /// <param name="expression">The root node of a parsed expression tree.</param>
        /// <returns>The collection of terms.</returns>
        public List<string> Tokenize(Expression expression)
        {
            expression.Accept(this);
            return this.terms;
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
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="OrExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(OrExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="BoostExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(BoostExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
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
        /// Visits the specified <see cref="StringPropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(StringPropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="IntegerPropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IntegerPropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="DecimalPropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DecimalPropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="BooleanPropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(BooleanPropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="DatePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DatePropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="IntegerValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IntegerValueExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="StringValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(StringValueExpression expression)
        {
            if (expression != null)
            {
                this.AddTerms(expression.Value);
            }
        }

        /// <summary>
        /// Visits the specified <see cref="QuotedStringValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(QuotedStringValueExpression expression)
        {
            if (expression != null)
            {
                this.AddTerms(expression.Value);
            }
        }

        /// <summary>
        /// Visits the specified <see cref="DecimalValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DecimalValueExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="BooleanValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(BooleanValueExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="DateValueExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DateValueExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="EqualsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="NotEqualsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(NotEqualsExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="LessThanExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="GreaterThanExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="NotExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(NotExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="GreaterThanOrEqualsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="LessThanOrEqualsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Visits the specified <see cref="IsNullExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IsNullExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="IsNotNullExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IsNotNullExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="KeywordExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(KeywordExpression expression)
        {
            if (expression.Property == null)
            {
                expression.Phrase.Accept(this);
            }
            else
            {
                expression.Property.Accept(this);
                expression.Phrase.Accept(this);
            }
        }

        /// <summary>
        /// Visits the specified <see cref="ContainsExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(ContainsExpression expression)
        {
            if (expression.Property == null)
            {
                expression.Phrase.Accept(this);
            }
            else
            {
                expression.Property.Accept(this);
                expression.Phrase.Accept(this);
            }
        }

        /// <summary>
        /// Visits the specified <see cref="ScopeExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(ScopeExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="DefaultScopeExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DefaultScopeExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="BooleanMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(BooleanMultiValuePropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="DateMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DateMultiValuePropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="DecimalMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(DecimalMultiValuePropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="IntegerMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(IntegerMultiValuePropertyExpression expression)
        {
            // do nothing
        }

        /// <summary>
        /// Visits the specified <see cref="StringMultiValuePropertyExpression"/> node in an expression tree.
        /// </summary>
        /// <param name="expression">The expression node being visited.</param>
        public override void Visit(StringMultiValuePropertyExpression expression)
        {
            // do nothing
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Assembles the legitimate search terms out of an input phrase. This will include individual words
        /// in the phrase, as well as combinations of multiple words in the phrase, wrapped in quotes.
        /// </summary>
        /// <param name="phrase">The phrase used for searching.</param>
        private void AddTerms(string phrase)
        {
            this.terms.Add(phrase.Trim().ToLowerInvariant());

            var tokens = new List<string>();

            // parse out the individual terms from the input by separating the quoted and non-quoted words in the phrase
            var quotePattern = new System.Text.RegularExpressions.Regex("[\\\"](.+?)[\\\"]");
            foreach (System.Text.RegularExpressions.Match match in quotePattern.Matches(phrase))
            {
                tokens.Add(match.Groups[1].Value.ToLowerInvariant().Trim());
            }

            // use a regex to replace the quoted phrases in the string with an empty string. 
            // This will allow us to tokenize the remaining phrase into separate words.
            phrase = quotePattern.Replace(phrase, m => string.Empty);

            var tokenPattern = new System.Text.RegularExpressions.Regex("\\b\\w+\\b");
            foreach (System.Text.RegularExpressions.Match match in tokenPattern.Matches(phrase))
            {
                tokens.Add(match.Value.ToLowerInvariant().Trim());
            }

            // add each unique token to the list of terms
            foreach (string token in tokens)
            {
                if (!string.IsNullOrWhiteSpace(token) && !this.terms.Contains(token))
                {
                    this.terms.Add(token);
                }
            }
        }

        #endregion
    }
}
