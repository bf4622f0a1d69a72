/*
 * Walks a search expression tree and gathers lowercase search terms from its string and
 * quoted-string value nodes into one list. Logical and comparison nodes recurse into both
 * operands, and keyword and contains nodes recurse into their phrase. NotEquals, Not, IsNull,
 * IsNotNull, scope nodes, property nodes and non-string values add nothing. The list lives on the
 * instance and is never cleared, so repeated Tokenize calls on one visitor add to the same list.
 */
namespace Jallavik.Cms.Search.FS2010
{
    using System;
    using System.Collections.Generic;
    using System.Text.RegularExpressions;

    using Jallavik.Cms.Search.Expressions;

    public class FS2010TermVisitor : ExpressionVisitor
    {
        private List<string> terms;

        public FS2010TermVisitor()
        {
            this.terms = new List<string>();
        }

        public List<string> Tokenize(Expression expression)
        {
            expression.Accept(this);
            return this.terms;
        }

        /// <summary>
        /// Hands the node back to its own Accept so that the overload for its concrete type runs.
        /// </summary>
        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(AndExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        public override void Visit(OrExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(StringPropertyExpression expression)
        {
        }

        public override void Visit(IntegerPropertyExpression expression)
        {
        }

        public override void Visit(DecimalPropertyExpression expression)
        {
        }

        public override void Visit(BooleanPropertyExpression expression)
        {
        }

        public override void Visit(DatePropertyExpression expression)
        {
        }

        public override void Visit(IntegerValueExpression expression)
        {
        }

        public override void Visit(StringValueExpression expression)
        {
            if(expression != null)
            {
                this.AddTerms(expression.Value);
            }
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            if (expression != null)
            {
                this.AddTerms(expression.Value);
            }
        }

        public override void Visit(DecimalValueExpression expression)
        {
        }

        public override void Visit(BooleanValueExpression expression)
        {
        }

        public override void Visit(DateValueExpression expression)
        {
        }

        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        public override void Visit(NotEqualsExpression expression)
        {
        }

        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        public override void Visit(NotExpression expression)
        {
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            expression.Right.Accept(this);
        }

        public override void Visit(IsNullExpression expression)
        {
        }

        public override void Visit(IsNotNullExpression expression) 
        {
        }

        /// <summary>
        /// The property is visited, but the property overloads add nothing, so only the phrase
        /// contributes terms.
        /// </summary>
        public override void Visit(KeywordExpression expression)
        {
            if(expression.Property == null)
            {
                expression.Phrase.Accept(this);
            }
            else
            {
                expression.Property.Accept(this);
                expression.Phrase.Accept(this);
            }
        }

        public override void Visit(ContainsExpression expression)
        {
            if(expression.Property == null)
            {
                expression.Phrase.Accept(this);
            }
            else
            {
                expression.Property.Accept(this);
                expression.Phrase.Accept(this);
            }
        }

        public override void Visit(ScopeExpression expression)
        {
        }

        public override void Visit(DefaultScopeExpression expression)
        {
        }

        /// <summary>
        /// Adds the whole phrase first, then each quoted part, then the word-boundary pieces of
        /// what is left once the quoted parts are removed; all are trimmed and lowercased. For Red
        /// "big car" fast this gives red "big car" fast, big car, red and fast, in that order.
        /// </summary>
        private void AddTerms(string phrase)
        {
            // The whole phrase is added without a duplicate check, unlike the pieces below.
            this.terms.Add(phrase.Trim().ToLowerInvariant());

            var matches = new List<string>();

            Regex quotedTerms = new Regex("[\\\"](.+?)[\\\"]");
            foreach (var match in quotedTerms.Matches(phrase))
            {
                // Group 1 is the text between the quotes, without the quote characters.
                matches.Add(((Match)match).Groups[1].Value.ToLowerInvariant().Trim());
            }

            // Quoted parts are removed so that their words are not split again into single terms.
            phrase = quotedTerms.Replace(phrase, m => string.Empty);

            // The lazy match runs from one word boundary to the next, so words and the gaps
            // between them come out as separate matches. In Red  fast, the two spaces form one
            // match that trims to empty.
            Regex simpleTerms = new Regex(@"\b.+?\b");
            foreach (var match in simpleTerms.Matches(phrase))
            {
                matches.Add(((Match)match).Value.ToLowerInvariant().Trim());
            }

            foreach (var name in matches)
            {
                // Blank matches are skipped, and so are terms already collected, including earlier
                // whole phrases.
                if (!string.IsNullOrWhiteSpace(name) && !this.terms.Contains(name))
                {
                    this.terms.Add(name);
                }
            }
        }
    }
}
