namespace Jallavik.Cms.Search.SS2010
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// The SS2010 Term Visitor class.  This class is responsible
    /// for determining what query terms should be represented
    /// in a SS2010 response.
    /// </summary>
    public class SS2010TermVisitor : ExpressionVisitor
    {
        #region Fields

        /// <summary>
        /// A collection of terms that this visitor has
        /// identified in a SS2010 user query.
        /// </summary>
        private List<string> terms;

        #endregion // Fields

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the 
        /// SS2010TermVisitor class.
        /// </summary>
        public SS2010TermVisitor()
        {
            // One list per visitor instance. Tokenize keeps appending to it, so a reused visitor
            // returns terms from every earlier call.
            this.terms = new List<string>();            
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Retrieves all terms that have been identified in the
        /// given SS2010 expression tree.
        /// </summary>
        /// <param name="expression">
        /// The root node of an expression tree.
        /// </param>
        /// <returns>A list of terms identified in the expression tree.</returns>
        public List<string> Tokenize(Expression expression)
        {
            // The root must not be null; AddQueryTerms checks for null before calling. The
            // internal list itself is returned, not a copy.
            expression.Accept(this);

            return this.terms;
        }

        /// <summary>
        /// Invokes this visitor's behavior against an
        /// abstract expression type.
        /// </summary>
        /// <param name="expression">An abstract expression type.</param>
        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// Invokes this visitor's behavior against an
        /// AND expression.
        /// </summary>
        /// <param name="expression">An AND expression.</param>
        public override void Visit(AndExpression expression)
        {
            // Both sides are walked, left first, so terms keep the order they have in the query.
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Invokes this visitor's behavior against an
        /// OR expression.
        /// </summary>
        /// <param name="expression">An OR expression.</param>
        public override void Visit(OrExpression expression)
        {
            // OR branches are walked the same as AND, so words from either alternative become
            // terms.
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Invokes this visitor's behavior against a
        /// property expression.
        /// </summary>
        /// <param name="expression">A property expression.</param>
        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// Invokes this visitor's behavior against a
        /// string property expression.
        /// </summary>
        /// <param name="expression">
        /// A string property expression.
        /// </param>
        public override void Visit(StringPropertyExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against an
        /// integer property expression.
        /// </summary>
        /// <param name="expression">An integer property expression.</param>
        public override void Visit(IntegerPropertyExpression expression)
        {
        }
        
        /// <summary>
        /// Invokes this visitor's behavior against a
        /// decimal property expression.
        /// </summary>
        /// <param name="expression">A decimal property expression.</param>
        public override void Visit(DecimalPropertyExpression expression)
        {
        }
        
        /// <summary>
        /// Invokes this visitor's behavior against a
        /// boolean property expression.
        /// </summary>
        /// <param name="expression">A boolean property expression.</param>
        public override void Visit(BooleanPropertyExpression expression)
        {
        }
        
        /// <summary>
        /// Invokes this visitor's behavior against a
        /// date property expression.
        /// </summary>
        /// <param name="expression">A date property expression.</param>
        public override void Visit(DatePropertyExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against an integer value
        /// expression.
        /// </summary>
        /// <param name="expression">An integer value expression.</param>
        public override void Visit(IntegerValueExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against a
        /// string value expression.
        /// </summary>
        /// <param name="expression">A string value expression.</param>
        public override void Visit(StringValueExpression expression)
        {
            // Plain and quoted values are handled alike: the quotes get no phrase-only treatment
            // and the value is still split into words.
            if (expression != null)
            {
                this.AddTerms(expression.Value);
            }
        }

        /// <summary>
        /// Invokes this visitor's behavior against a
        /// quoted string value expression.
        /// </summary>
        /// <param name="expression">
        /// A quoted string value expression.
        /// </param>
        public override void Visit(QuotedStringValueExpression expression)
        {
            if (expression != null)
            {
                this.AddTerms(expression.Value);
            }
        }

        /// <summary>
        /// Invokes this visitor's behavior against a
        /// decimal value expression.
        /// </summary>
        /// <param name="expression">A decimal value expression.</param>
        public override void Visit(DecimalValueExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against a
        /// boolean value expression.
        /// </summary>
        /// <param name="expression">A boolean value expression.</param>
        public override void Visit(BooleanValueExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against a
        /// date value expression.
        /// </summary>
        /// <param name="expression">A date value expression.</param>
        public override void Visit(DateValueExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against an equals
        /// expression.
        /// </summary>
        /// <param name="expression">An equals expression.</param>
        public override void Visit(EqualsExpression expression)
        {
            // Both operands are walked, but property visits add nothing and only string or quoted
            // string values add terms, so a comparison with a number, date or boolean value
            // contributes none.
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }
        
        /// <summary>
        /// Invokes this visitor's behavior against a not-equals
        /// expression.
        /// </summary>
        /// <param name="expression">A not-equals expression.</param>
        public override void Visit(NotEqualsExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against a less-than
        /// expression.
        /// </summary>
        /// <param name="expression">A less-than expression.</param>
        public override void Visit(LessThanExpression expression)
        {
            // As with equals, only a string value operand yields terms. Not-equals and NOT nodes
            // are never walked, so negated words never become terms.
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Invokes this visitor's behavior against a greater-than
        /// expression.
        /// </summary>
        /// <param name="expression">A greater-than expression.</param>
        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Invokes this visitor's behavior against a not
        /// expression.
        /// </summary>
        /// <param name="expression">A not expression.</param>
        public override void Visit(NotExpression expression)
        {
        }
        
        /// <summary>
        /// Invokes this visitor's behavior against a 
        /// greater-than-or-equal-to expression.
        /// </summary>
        /// <param name="expression">
        /// A greater-than-or-equal-to expression.
        /// </param>
        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Invokes this visitor's behavior against a 
        /// less-than-or-equal-to expression.
        /// </summary>
        /// <param name="expression">
        /// A less-than-or-equal-to expression.
        /// </param>
        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Invokes this visitor's behavior against a is-null
        /// expression.
        /// </summary>
        /// <param name="expression">An is-null expression.</param>
        public override void Visit(IsNullExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against an
        /// is-not-null expression.
        /// </summary>
        /// <param name="expression">An is-not-null expression.</param>
        public override void Visit(IsNotNullExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against a keyword
        /// expression.
        /// </summary>
        /// <param name="expression">A keyword expression.</param>
        public override void Visit(KeywordExpression expression)
        {
            // The property, when present, is walked before the phrase. Property visits add
            // nothing, so only the phrase supplies terms.
            if (expression.Property == null)
            {
                ((Expression)expression.Phrase).Accept(this);
            }
            else
            {
                ((Expression)expression.Property).Accept(this);
                ((Expression)expression.Phrase).Accept(this);
            }
        }

        /// <summary>
        /// Invokes this visitor's behavior against a contains
        /// expression.
        /// </summary>
        /// <param name="expression">A contains expression.</param>
        public override void Visit(ContainsExpression expression)
        {
            // Same order as keyword expressions: property first, then phrase.
            if (expression.Property == null)
            {
                expression.Phrase.Accept(this);
            }
            else
            {
                ((Expression)expression.Property).Accept(this);
                expression.Phrase.Accept(this);
            }
        }

        /// <summary>
        /// Invokes this visitor's behavior against a scope
        /// expression.
        /// </summary>
        /// <param name="expression">A scope expression.</param>
        public override void Visit(ScopeExpression expression)
        {
        }

        /// <summary>
        /// Invokes this visitor's behavior against a default
        /// scope expression.
        /// </summary>
        /// <param name="expression">A default scope expression.</param>
        public override void Visit(DefaultScopeExpression expression)
        {
        }

        #endregion // Public Methods

        #region Private Methods

        /// <summary>
        /// Adds a phrase (string of text) to the visitor's list of
        /// terms.  This method will break up the terms along space
        /// boundaries.
        /// </summary>
        /// <param name="phrase">The phrase to add.</param>
        private void AddTerms(string phrase)
        {
            // The whole phrase goes in first, trimmed and lowercased but not checked for
            // duplicates, then each word. Example: " Red Car " adds red car, red and car.
            this.terms.Add(phrase.Trim().ToLowerInvariant());

            // Any words separated by whitespace are added seperately
            foreach (string word in phrase.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries))
            {
                // Each word is added only once, and a word equal to the whole phrase, as in a
                // one-word value, is not repeated.
                if (!this.terms.Contains(word.Trim().ToLowerInvariant()))
                {
                    this.terms.Add(word.Trim().ToLowerInvariant());
                }
            }
        }

        #endregion // Private Methods
    }
}
