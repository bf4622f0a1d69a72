using System;
using System.Linq;
using System.Text;

namespace Jallavik.Cms.Search.SS2010
{
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// SS2010 keyword query expression visitor
    /// </summary>
    public class SS2010KeywordExpressionVisitor : ExpressionVisitor
    {
        /// <summary>
        /// Internal string builder
        /// </summary>
        StringBuilder sb;

        /// <summary>
        /// Property: ExpressionString
        /// </summary>
        string ExpressionString
        {
            get;
            set;
        }

        /// <summary>
        /// Property: IsAndChain
        /// Whether the current top-level expression is an AND expression.
        /// </summary>
        bool IsAndChain
        {
            get;
            set;
        }

        string Phrase
        {
            get;
            set;
        }

        /// <summary>
        /// Property: Parenthetical
        /// </summary>
        bool explicitPrecedence;

        bool ImplicitAnd
        {
            get;
            set;
        }

        /// <summary>
        /// Default constructor for initializing and contained data
        /// </summary>
        public SS2010KeywordExpressionVisitor():
            this(true, true)
        {            
        }

        /// <summary>
        /// Both flags decide the output shape: explicitPrecedence controls whether mixed AND/OR
        /// nesting gets parentheses, and implicitAnd seeds IsAndChain so a top-level AND is not
        /// wrapped.
        /// </summary>
        public SS2010KeywordExpressionVisitor(bool explicitPrecedence, bool implicitAnd)
            : base()
        {
            sb = new StringBuilder();
            this.explicitPrecedence = explicitPrecedence;
            this.ImplicitAnd = implicitAnd;
            // Starting IsAndChain at true means a top-level OR gets parentheses and a top-level
            // AND does not; starting it at false reverses that.
            this.IsAndChain = implicitAnd;
            this.Phrase = "";

            this.ExpressionString = "";
        }

        /// <summary>
        /// Method: Visit
        /// Visit the expression to convert it to a keyword query
        /// </summary>
        /// <param name="expression">Expression to transalte</param>
         public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// Method: Visit
        /// Process the SQL And block
        /// </summary>
        /// <param name="expression">The And expression to process into the string builder</param>
        public override void Visit(AndExpression expression)
        {
            // The previous chain state is saved and restored after the children, so nested visits
            // see the operator of their direct parent only.
            bool oldIsAndChain = IsAndChain;

            IsAndChain = true;
            // Parentheses are added only when the parent was not an AND, so a run of ANDs stays
            // flat: (a AND b) AND c gives "a AND b AND c".
            if (explicitPrecedence && !oldIsAndChain)
            {
                sb.Append("(");
            }

            expression.Left.Accept(this);

            sb.Append(" AND ");
            expression.Right.Accept(this);

            if (explicitPrecedence && !oldIsAndChain)
            {
                // The trailing space after the closing parenthesis is cleared by the Trim in
                // ToString when this group ends the query.
                sb.Append(") ");
            }

            IsAndChain = oldIsAndChain;
        }

        /// <summary>
        /// Method: Visit
        /// Process the SQL Or block
        /// </summary>
        /// <param name="expression">The Or expression to process into the string builder</param>
        public override void Visit(OrExpression expression)
        {
            // The mirror of the AND case: an OR under an AND parent is wrapped, so a AND (b OR c)
            // keeps its meaning as "a AND (b OR c) ".
            bool oldIsAndChain = IsAndChain;

            IsAndChain = false;
            // With explicitPrecedence off, no parentheses are ever written and precedence is left
            // to the search server.
            if (explicitPrecedence)
            {
                if (oldIsAndChain)
                {
                    sb.Append("(");
                }
            }

            expression.Left.Accept(this);

            sb.Append(" OR ");

            expression.Right.Accept(this);

            if (explicitPrecedence)
            {
                if (oldIsAndChain)
                {
                    sb.Append(") ");
                }
            }

            IsAndChain = oldIsAndChain;
        }

        /// <summary>
        /// Method: Visit
        /// Process the property block
        /// </summary>
        /// <param name="expression">Expression tree element representing the property</param>
        public override void Visit(PropertyExpression expression)
        {
            // This relies on the concrete property type overriding Accept; a bare
            // PropertyExpression whose Accept calls back here would recurse until the stack
            // overflows.
            expression.Accept(this);
        }

        /// <summary>
        /// Method: Visit
        /// Process the string property
        /// </summary>
        /// <param name="expression">Expression tree element representing the property</param>
        public override void Visit(StringPropertyExpression expression)
        {
            sb.Append(expression.Name);
        }

        /// <summary>
        /// Method: Visit
        /// Process the integer property
        /// </summary>
        /// <param name="expression">Expression tree element representing the property</param>
        public override void Visit(IntegerPropertyExpression expression)
        {
            sb.Append(expression.Name);
        }

        /// <summary>
        /// Method: Visit
        /// Process the decimal property
        /// </summary>
        /// <param name="expression">Expression tree element representing the property</param>
        public override void Visit(DecimalPropertyExpression expression)
        {
            sb.Append(expression.Name);
        }

        /// <summary>
        /// Method: Visit
        /// Process the boolean property
        /// </summary>
        /// <param name="expression">Expression tree element representing the property</param>
        public override void Visit(BooleanPropertyExpression expression)
        {
            sb.Append(expression.Name);
        }

        /// <summary>
        /// Method: Visit
        /// Process the date property
        /// </summary>
        /// <param name="expression">Expression tree element representing the property</param>
        public override void Visit(DatePropertyExpression expression)
        {
            sb.Append(expression.Name);
        }

        /// <summary>
        /// Method: Visit
        /// Process the integer value
        /// </summary>
        /// <param name="expression">Expression tree element representing the value</param>
        public override void Visit(IntegerValueExpression expression)
        {
            sb.Append(expression.Value.ToString());
        }

        /// <summary>
        /// Method: Visit
        /// Process the string value
        /// </summary>
        /// <param name="expression">Expression tree element representing the value</param>
        public override void Visit(StringValueExpression expression)
        {
            // Embedded double quotes are removed rather than escaped, so the value cannot end the
            // quoted term early; a value of say "a" b becomes "a b".
            sb.Append("\"").Append(expression.Value.Replace("\"", string.Empty)).Append("\"");
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            sb.Append("\"").Append(expression.Value.Replace("\"", string.Empty)).Append("\"");
        }

        /// <summary>
        /// Method: Visit
        /// Process the decimal value
        /// </summary>
        /// <param name="expression">Expression tree element representing the value</param>
        public override void Visit(DecimalValueExpression expression)
        {
            sb.Append(expression.Value.ToString(System.Globalization.CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Method: Visit
        /// Process the boolean value
        /// </summary>
        /// <param name="expression">Expression tree element representing the value</param>
        public override void Visit(BooleanValueExpression expression)
        {
            // Booleans are written as 1 and 0, not true and false.
            sb.Append(expression.Value ? "1" : "0");
        }

        /// <summary>
        /// Method: Visit
        /// Process the date property
        /// </summary>
        /// <param name="expression">Expression tree element representing the property</param>
        public override void Visit(DateValueExpression expression)
        {
            // Dates are written as Windows file time, a count of 100-nanosecond ticks since 1601
            // UTC, after ToFileTime converts local times to UTC.
            sb.Append(expression.Value.ToFileTime().ToString());
        }

        /// <summary>
        /// Method: Visit
        /// Process the eqaual comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the comparison</param>
        public override void Visit(EqualsExpression expression)
        {
            // Comparison visitors quote the property name, so for example Size greater than 10
            // becomes "Size">10.
            sb.Append("\"");
            expression.Left.Accept(this);
            sb.Append("\"");

            sb.Append("=");
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Method: Visit
        /// Process the not equal comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the comparison</param>
        public override void Visit(NotEqualsExpression expression)
        {
            sb.Append("\"");
            expression.Left.Accept(this);
            sb.Append("\"");

            sb.Append("<>");
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Method: Visit
        /// Process the less than comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the comparison</param>
        public override void Visit(LessThanExpression expression)
        {
            sb.Append("\"");
            expression.Left.Accept(this);
            sb.Append("\"");

            sb.Append("<");
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Method: Visit
        /// Process the greater than comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the comparison</param>
        public override void Visit(GreaterThanExpression expression)
        {
            sb.Append("\"");
            expression.Left.Accept(this);
            sb.Append("\"");

            sb.Append(">");
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Method: Visit
        /// Process the not comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the not operator</param>
        public override void Visit(Jallavik.Cms.Search.Expressions.NotExpression expression)
        {
            // Negation is a leading minus; the spaces on both sides keep it apart from the terms
            // next to it.
            sb.Append(" -");
            expression.Expression.Accept(this);

            sb.Append(" ");
        }

        /// <summary>
        /// Method: Visit
        /// Process the greater than comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the comparison</param>
        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            sb.Append("\"");
            expression.Left.Accept(this);
            sb.Append("\"");

            sb.Append(">=");
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Method: Visit
        /// Process the less than comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the comparison</param>
        public override void Visit(LessThanOrEqualsExpression expression)
        {
            sb.Append("\"");
            expression.Left.Accept(this);
            sb.Append("\"");

            sb.Append("<=");
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Method: Visit
        /// Process the is null comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the comparison</param>
        public override void Visit(IsNullExpression expression)
        {
        }

        /// <summary>
        /// Method: Visit
        /// Process the is not null comparison
        /// </summary>
        /// <param name="expression">Expression tree element representing the comparison</param>
        public override void Visit(IsNotNullExpression expression)
        {
        }

        /// <summary>
        /// Without a property the phrase value is written raw, with no quotes or quote stripping,
        /// so it can carry keyword syntax of its own; with a property it goes through the value
        /// visitors and is quoted.
        /// </summary>
        public override void Visit(KeywordExpression expression)
        {
            if (expression.Property == null)
            {
                sb.AppendFormat("{0}", expression.Phrase.Value);
            }
            else
            {
                sb.Append("\"");
                expression.Property.Accept(this);
                sb.Append("\"");

                sb.Append(":");
                expression.Phrase.Accept(this);
            }
        }
        public override void Visit(ContainsExpression expression)
        {
            // Keyword syntax here cannot express inflection or synonym expansion, so every other
            // word form is rejected instead of being quietly matched exactly.
            if (expression.Forms != WordForms.Exact)
            {
                throw new NotSupportedException("A ContainsExpression only supports the 'Exact' word form (WordForms.Exact) when applied to a keyword query.");
            }

            if (expression.Property == null)
            {
                expression.Phrase.Accept(this);
            }
            else
            {
                sb.Append("\"");
                expression.Property.Accept(this);
                sb.Append("\"");

                sb.Append(":");
                expression.Phrase.Accept(this);
            }
        }

        /// <summary>
        /// Method: Visit
        /// Process the scope statement
        /// </summary>
        /// <param name="expression">The scope expression to process into the string builder</param>
        public override void Visit(ScopeExpression expression)
        {
            // A scope becomes the comparison "scope"=<value>, so how it is written depends on how
            // the scope expression visits itself as the right-hand side.
            EqualsExpression eq = new EqualsExpression(PropertyExpression.CreateStringProperty("scope"), expression);
            eq.Accept(this);
        }

        /// <summary>
        /// Method: ToString
        /// Overload the ToString so we can return the generated string
        /// </summary>
        /// <returns>The string representation of the expression tree as get from the string builder</returns>
        public override string ToString()
        {
            // The trim removes the space left by a leading NOT and by trailing parentheses.
            return sb.ToString().Trim();
        }
    }
}
