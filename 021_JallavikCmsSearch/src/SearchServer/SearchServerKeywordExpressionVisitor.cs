/*
 * Turns a search expression tree into keyword query text using double dispatch: each node's Accept
 * calls back the Visit overload for its type, and every overload appends to one shared
 * StringBuilder that is never cleared. ToString returns the trimmed buffer. AND and OR nodes pass
 * down whether the surrounding context is an AND chain, so that with explicit precedence on,
 * brackets appear only where the operator switches between AND and OR. Comparisons, keywords and
 * contains terms wrap the property name in double quotes before the operator or colon.
 */
namespace Jallavik.Cms.Search.SearchServer
{
    using System;
    using System.Globalization;
    using System.Text;
    using Jallavik.Cms.Search.Expressions;

    public class SearchServerKeywordExpressionVisitor : ExpressionVisitor
    {
        /// <summary>
        /// When true, AND and OR nodes add brackets wherever the operator differs from the
        /// enclosing context.
        /// </summary>
        private bool explicitPrecedence;
        private StringBuilder sb;

        /// <summary>
        /// Both flags default to true, so the top level counts as an AND context: a top-level OR
        /// gets brackets and a top-level AND does not.
        /// </summary>
        public SearchServerKeywordExpressionVisitor() : this(true, true) { }

        public SearchServerKeywordExpressionVisitor(bool explicitPrecedence, bool implicitAnd)
        {
            this.sb = new StringBuilder();
            this.explicitPrecedence = explicitPrecedence;
            this.ImplicitAnd = implicitAnd;
            // The top-level context matches implicitAnd, because loose terms at the top are joined
            // as if by AND.
            this.IsAndChain = implicitAnd;
            this.Phrase = string.Empty;
            this.ExpressionString = string.Empty;
        }

        private string ExpressionString { get; set; }

        private bool IsAndChain { get; set; }

        private string Phrase { get; set; }

        private bool ImplicitAnd { get; set; }

        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(AndExpression expression)
        {
            // The caller's context is saved here and restored at the end, so siblings visited
            // after this node still see the original value.
            bool oldIsAndChain = this.IsAndChain;
            this.IsAndChain = true;

            // Example with defaults: for A OR (B AND C), the OR sets the context to false, so the
            // nested AND writes "(B AND C) ". In A AND B AND C, the inner AND sees true and adds
            // no brackets.
            if (this.explicitPrecedence == true && oldIsAndChain == false)
            {
                // open precedence bracket
                this.sb.Append("(");
            }

            expression.Left.Accept(this);
            this.sb.Append(" AND ");
            expression.Right.Accept(this);

            if (this.explicitPrecedence == true && oldIsAndChain == false)
            {
                // close precedence bracket
                this.sb.Append(") ");
            }

            this.IsAndChain = oldIsAndChain;
        }

        public override void Visit(OrExpression expression)
        {
            bool oldIsAndChain = this.IsAndChain;
            this.IsAndChain = false;

            // This mirrors the AND case: an OR nested inside an AND context is bracketed, giving
            // "(A OR B) ".
            if (this.explicitPrecedence == true && oldIsAndChain == true)
            {
                // open precedence bracket
                this.sb.Append("(");
            }

            expression.Left.Accept(this);
            this.sb.Append(" OR ");
            expression.Right.Accept(this);

            if (this.explicitPrecedence == true && oldIsAndChain == true)
            {
                // close precedence bracket
                this.sb.Append(") ");
            }

            this.IsAndChain = oldIsAndChain;
        }

        // primitives

        public override void Visit(PropertyExpression expression)
        {
            // Accept re-dispatches to the overload for the concrete property type.
            expression.Accept(this);
        }

        public override void Visit(StringPropertyExpression expression)
        {
            // The name is written bare; comparison visitors add the surrounding quotes.
            this.sb.Append(expression.Name);
        }

        public override void Visit(IntegerPropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(DecimalPropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(BooleanPropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(DatePropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(IntegerValueExpression expression)
        {
            this.sb.Append(expression.Value.ToString());
        }

        public override void Visit(StringValueExpression expression)
        {
            // Embedded double quotes are removed, not escaped, so a"b becomes "ab" and cannot end
            // the literal early.
            this.sb.Append("\"").Append(expression.Value.Replace("\"", string.Empty)).Append("\"");
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            this.sb.Append("\"").Append(expression.Value.Replace("\"", string.Empty)).Append("\"");
        }

        public override void Visit(DecimalValueExpression expression)
        {
            // Invariant culture keeps the decimal separator as '.', so 1.5 never becomes 1,5.
            this.sb.Append(Convert.ToString(expression.Value, CultureInfo.InvariantCulture));
        }

        public override void Visit(BooleanValueExpression expression)
        {
            // Booleans are written as 1 or 0.
            this.sb.Append(expression.Value ? "1" : "0");
        }

        public override void Visit(DateValueExpression expression)
        {
            // Dates become Windows file time, a count of 100-nanosecond ticks since 1601 UTC.
            // ToFileTime throws for dates before that.
            this.sb.Append(expression.Value.ToFileTime().ToString());
        }

        public override void Visit(EqualsExpression expression)
        {
            // Example: a property Title compared with value x gives "Title"="x".
            this.sb.Append("\"");
            expression.Left.Accept(this);
            this.sb.Append("\"");
            this.sb.Append("=");
            expression.Right.Accept(this);
        }

        public override void Visit(NotEqualsExpression expression)
        {
            this.sb.Append("\"");
            expression.Left.Accept(this);
            this.sb.Append("\"");
            this.sb.Append("<>");
            expression.Right.Accept(this);
        }

        public override void Visit(LessThanExpression expression)
        {
            this.sb.Append("\"");
            expression.Left.Accept(this);
            this.sb.Append("\"");
            this.sb.Append("<");
            expression.Right.Accept(this);
        }

        public override void Visit(GreaterThanExpression expression)
        {
            this.sb.Append("\"");
            expression.Left.Accept(this);
            this.sb.Append("\"");
            this.sb.Append(">");
            expression.Right.Accept(this);
        }

        public override void Visit(NotExpression expression)
        {
            // The leading and trailing spaces separate the negated term from its neighbours; any
            // spaces left at the ends are trimmed by ToString.
            this.sb.Append(" -");
            expression.Expression.Accept(this);
            this.sb.Append(" ");
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            this.sb.Append("\"");
            expression.Left.Accept(this);
            this.sb.Append("\"");
            this.sb.Append(">=");
            expression.Right.Accept(this);
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            this.sb.Append("\"");
            expression.Left.Accept(this);
            this.sb.Append("\"");
            this.sb.Append("<=");
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Null tests add no text to the query.
        /// </summary>
        public override void Visit(IsNullExpression expression)
        {
        }

        public override void Visit(IsNotNullExpression expression)
        {
        }

        public override void Visit(KeywordExpression expression)
        {
            if (expression.Property == null)
            {
                // Without a property, the phrase's raw Value is written without quoting or quote
                // removal, unlike the scoped branch, which dispatches the phrase through Accept.
                sb.AppendFormat("{0}", expression.Phrase.Value);
                return;
            }

            this.sb.Append("\"");
            expression.Property.Accept(this);
            this.sb.Append("\"");

            this.sb.Append(":");
            expression.Phrase.Accept(this);
        }

        public override void Visit(ContainsExpression expression)
        {
            // Any word form other than Exact throws before text is appended.
            if (expression.Forms != WordForms.Exact)
            {
                throw new NotSupportedException("A ContainsExpression only supports the 'Exact' word form " +
                                                "(WordForms.Exact) when applied to a keyword query.");
            }

            if (expression.Property == null)
            {
                // An unscoped phrase goes through its own overload, so a string value is quoted,
                // for example "term".
                expression.Phrase.Accept(this);
                return;
            }

            this.sb.Append("\"");
            expression.Property.Accept(this);
            this.sb.Append("\"");

            this.sb.Append(":");
            expression.Phrase.Accept(this);
        }
        
        public override void Visit(ScopeExpression expression)
        {
            // A scope is rendered as an equality test between the scope property name and the
            // scope expression itself.
            new EqualsExpression(
                PropertyExpression.CreateStringProperty(SearchType.ScopePropertyName), 
                expression).Accept(this);
        }

        public override string ToString()
        {
            // Trim drops edge spaces left by NOT and closing brackets, so "(A OR B) " becomes "(A
            // OR B)".
            return this.sb.ToString().Trim();
        }
    }
}
