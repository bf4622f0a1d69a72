/*
 * Turns a search expression tree into one query string by double dispatch: each node's Accept
 * calls back the matching Visit overload, which appends its text to a single StringBuilder that
 * ToString returns. The clauses come out in order only if AppendSelect, AppendWhere and
 * AppendOrderBy are called in that order, because each one appends to the end of the same buffer.
 * The other state, inContains, decides whether a string value is written as a full-text term or as
 * a SQL literal. Nothing resets the buffer, so an instance holds everything appended since it was
 * constructed.
 */
namespace Jallavik.Cms.Search.MSCommon
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// Writes a query as the full-text SQL ("MSSQLFT") of the Microsoft search servers:
    /// SELECT Title, Url FROM SCOPE() WHERE ("scope" = 'Site' AND CONTAINS("Title", '"annual report"'))
    /// ORDER BY Rank DESC. Comparisons quote the property and give strings in single quotes;
    /// CONTAINS takes the phrase in double quotes, or FORMSOF(...) for inflections and thesaurus forms;
    /// keywords are FREETEXT over the property or the default properties.
    /// </summary>
    internal abstract class FullTextSqlExpressionVisitor : ExpressionVisitor
    {
        /// <summary>
        /// Written only by appending and never cleared, so ToString returns the whole text built so
        /// far.
        /// </summary>
        private readonly StringBuilder sb = new StringBuilder();

        /// <summary>
        /// Set while a CONTAINS phrase is written, where string values are full-text terms.
        /// </summary>
        private bool inContains;

        /// <summary>
        /// Calls Accept on the node so that the overload for its concrete type does the writing,
        /// whatever static type the caller holds.
        /// </summary>
        public override void Visit(Expression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(AndExpression expression)
        {
            this.Binary(expression, " AND ");
        }

        public override void Visit(OrExpression expression)
        {
            this.Binary(expression, " OR ");
        }

        public override void Visit(NotExpression expression)
        {
            // NOT adds no parentheses of its own: an And or Or operand comes out parenthesized
            // through Binary, but a comparison comes out bare, as in NOT "Size" > 5.
            this.sb.Append("NOT ");
            expression.Expression.Accept(this);
        }

        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(StringPropertyExpression expression)
        {
            // Property names are double-quoted in conditions ("Title" = 'x'), while AppendSelect
            // and AppendOrderBy write the same names bare.
            this.AppendProperty(expression);
        }

        public override void Visit(IntegerPropertyExpression expression)
        {
            this.AppendProperty(expression);
        }

        public override void Visit(DecimalPropertyExpression expression)
        {
            this.AppendProperty(expression);
        }

        public override void Visit(BooleanPropertyExpression expression)
        {
            this.AppendProperty(expression);
        }

        public override void Visit(DatePropertyExpression expression)
        {
            this.AppendProperty(expression);
        }

        public override void Visit(StringValueExpression expression)
        {
            // Plain and quoted strings take the same path, and only inContains decides their form.
            this.AppendString(expression.Value);
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            this.AppendString(expression.Value);
        }

        public override void Visit(IntegerValueExpression expression)
        {
            this.sb.Append(expression.Value.ToString(CultureInfo.InvariantCulture));
        }

        public override void Visit(DecimalValueExpression expression)
        {
            // The invariant culture keeps the decimal point a dot, so 1.5 never comes out as 1,5
            // on a machine with a comma culture.
            this.sb.Append(expression.Value.ToString(CultureInfo.InvariantCulture));
        }

        public override void Visit(BooleanValueExpression expression)
        {
            // Booleans are written as the numbers 1 and 0, with no quotes.
            this.sb.Append(expression.Value ? "1" : "0");
        }

        public override void Visit(DateValueExpression expression)
        {
            // Dates are written as quoted text in a fixed year/month/day pattern with a 24-hour
            // clock, so 3 pm reads 15:00:00 under any culture.
            this.sb.Append("'").Append(expression.Value.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)).Append("'");
        }

        public override void Visit(EqualsExpression expression)
        {
            // Comparisons go through Comparison and get no parentheses; any And or Or around them
            // adds the parentheses.
            this.Comparison(expression, " = ");
        }

        public override void Visit(NotEqualsExpression expression)
        {
            this.Comparison(expression, " <> ");
        }

        public override void Visit(LessThanExpression expression)
        {
            this.Comparison(expression, " < ");
        }

        public override void Visit(GreaterThanExpression expression)
        {
            this.Comparison(expression, " > ");
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            this.Comparison(expression, " <= ");
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            this.Comparison(expression, " >= ");
        }

        public override void Visit(IsNullExpression expression)
        {
            // Writes the quoted property and then the test: "Author" IS NULL.
            expression.Property.Accept(this);
            this.sb.Append(" IS NULL");
        }

        public override void Visit(IsNotNullExpression expression)
        {
            expression.Property.Accept(this);
            this.sb.Append(" IS NOT NULL");
        }

        public override void Visit(KeywordExpression expression)
        {
            this.sb.Append("FREETEXT(");
            // With no property the search runs over the default properties:
            // FREETEXT(DEFAULTPROPERTIES, 'annual report').
            if (expression.Property == null)
            {
                this.sb.Append("DEFAULTPROPERTIES");
            }
            else
            {
                expression.Property.Accept(this);
            }

            this.sb.Append(", ");
            // The phrase is written outside the inContains scope, so it comes out as a
            // single-quoted literal with its quotes doubled, and its double quotes are kept.
            this.AppendString(expression.Phrase.Value);
            this.sb.Append(")");
        }

        public override void Visit(ContainsExpression expression)
        {
            this.sb.Append("CONTAINS(");
            // With no property the property part and its comma are left out, which gives
            // CONTAINS('"annual report"').
            if (expression.Property != null)
            {
                expression.Property.Accept(this);
                this.sb.Append(", ");
            }

            this.sb.Append("'");
            // Set only while the phrase is written, so any string node in it becomes a
            // double-quoted term; afterwards it is set back to false rather than to its earlier
            // value.
            this.inContains = true;
            expression.Phrase.Accept(this);
            this.inContains = false;
            this.sb.Append("')");
        }

        public override string ToString()
        {
            return this.sb.ToString();
        }

        /// <summary>
        /// SELECT with the names of the properties, and FROM SCOPE().
        /// </summary>
        protected void AppendSelect(IEnumerable<PropertyExpression> properties)
        {
            // Names are joined bare with commas, as in SELECT Title, Url FROM SCOPE().
            this.sb.Append("SELECT ").Append(string.Join(", ", properties.Select(p => p.Name))).Append(" FROM SCOPE()");
        }

        /// <summary>
        /// The WHERE clause; none when the tree is empty.
        /// </summary>
        protected void AppendWhere(Expression tree)
        {
            // A null tree writes no WHERE at all, which leaves a query that selects from the whole
            // scope.
            if (tree != null)
            {
                this.sb.Append(" WHERE ");
                tree.Accept(this);
            }
        }

        protected void AppendOrderBy(List<OrderData> orders)
        {
            // An empty list writes nothing. Any direction other than Ascending writes DESC, so
            // [Rank descending, Title ascending] becomes ORDER BY Rank DESC, Title ASC.
            if (orders.Count > 0)
            {
                this.sb.Append(" ORDER BY ").Append(string.Join(", ", orders.Select(o => o.Property.Name + (o.Direction == OrderDirection.Ascending ? " ASC" : " DESC"))));
            }
        }

        /// <summary>
        /// A CONTAINS term with the word's other forms: FORMSOF(INFLECTIONAL, "went").
        /// </summary>
        protected void AppendFormsOf(string forms, string word)
        {
            // The forms argument is written as given, for example INFLECTIONAL or THESAURUS, and
            // the word passes through Term.
            this.sb.AppendFormat("FORMSOF({0}, \"{1}\")", forms, Term(word));
        }

        private static string Term(string value)
        {
            // Takes the double quotes out, because a term sits inside double quotes, and doubles
            // the single quotes, because the whole CONTAINS argument sits inside single quotes:
            // O'Neil "Jr" becomes O''Neil Jr.
            return value.Replace("\"", string.Empty).Replace("'", "''");
        }

        private void AppendProperty(PropertyExpression property)
        {
            this.sb.Append("\"").Append(property.Name).Append("\"");
        }

        private void AppendString(string value)
        {
            if (this.inContains)
            {
                this.sb.Append("\"").Append(Term(value)).Append("\"");
            }
            else
            {
                // Outside CONTAINS only single quotes are doubled: it's becomes 'it''s', and any
                // double quotes stay as they are.
                this.sb.Append("'").Append(value.Replace("'", "''")).Append("'");
            }
        }

        /// <summary>
        /// Puts every AND and OR in parentheses so that the nesting of the tree survives without
        /// relying on precedence: And(x, Or(y, z)) is written (x AND (y OR z)).
        /// </summary>
        private void Binary(BinaryExpression expression, string op)
        {
            this.sb.Append("(");
            expression.Left.Accept(this);
            this.sb.Append(op);
            expression.Right.Accept(this);
            this.sb.Append(")");
        }

        private void Comparison(BinaryExpression expression, string op)
        {
            expression.Left.Accept(this);
            this.sb.Append(op);
            expression.Right.Accept(this);
        }
    }
}
