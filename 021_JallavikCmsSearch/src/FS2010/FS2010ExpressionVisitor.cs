/*
 * Renders a search expression tree into query language text by double dispatch: each Visit
 * overload appends its fragment to one StringBuilder and recurses into child nodes through Accept,
 * so the output order follows the tree. Logic operators become prefix calls such as and(a,b),
 * comparisons become property:value or property:range(...), and values get typed wrappers. The
 * buffer is never cleared, so an instance serves one tree, and ToString returns everything
 * appended so far. IsNull, IsNotNull and scope nodes throw instead of emitting text.
 */
using System;
using System.Linq;
using System.Text;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.FS2010
{
    public class FS2010ExpressionVisitor : ExpressionVisitor
    {
        /// <summary>
        /// Accumulates the rendered text across all Visit calls; it is read back through ToString.
        /// </summary>
        private StringBuilder sb;

        public FS2010ExpressionVisitor()
        {
            this.sb = new StringBuilder();
        }

        public override void Visit(Expression expression)
        {
            // Lets the node's Accept pick the overload for its concrete type.
            expression.Accept(this);
        }

        public override void Visit(AndExpression expression)
        {
            // Binary logic nodes render as prefix calls, so a AND b becomes and(a,b) with no space
            // after the comma.
            sb.Append("and(");
            expression.Left.Accept(this);
            sb.Append(",");
            expression.Right.Accept(this);
            sb.Append(")");
        }

        public override void Visit(OrExpression expression)
        {
            sb.Append("or(");
            expression.Left.Accept(this);
            sb.Append(",");
            expression.Right.Accept(this);
            sb.Append(")");
        }

        public override void Visit(PropertyExpression expression)
        {
            // Re-dispatches through Accept so the concrete property type's overload appends the
            // name.
            expression.Accept(this);
        }

        public override void Visit(DecimalPropertyExpression expression)
        {
            // Property names are lowercased, so Title and title render the same.
            sb.Append(expression.Name.ToLower());
        }

        public override void Visit(IntegerPropertyExpression expression)
        {
            sb.Append(expression.Name.ToLower());
        }

        public override void Visit(BooleanPropertyExpression expression)
        {
            sb.Append(expression.Name.ToLower());
        }

        public override void Visit(DatePropertyExpression expression)
        {
            sb.Append(expression.Name.ToLower());
        }

        public override void Visit(StringPropertyExpression expression)
        {
            sb.Append(expression.Name.ToLower());
        }

        public override void Visit(IntegerValueExpression expression)
        {
            sb.Append(expression.Value.ToString());
        }

        public override void Visit(StringValueExpression expression)
        {
            // Backslashes are doubled before quotes are escaped; in the other order the backslash
            // added for a quote would itself be doubled. The value a"b renders as "a\"b".
            sb.AppendFormat("\"{0}\"", expression.Value.Replace("\\", "\\\\").Replace("\"", @"\"""));
        }

        public override void Visit(DecimalValueExpression expression)
        {
            // Invariant culture keeps the decimal point a period, so 2.5 renders float(2.5) even
            // where the current culture uses a comma.
            sb.AppendFormat("float({0})", expression.Value.ToString(System.Globalization.CultureInfo.InvariantCulture));
        }

        public override void Visit(BooleanValueExpression expression)
        {
            // Booleans are sent as integers: true renders int(1), false renders int(0).
            sb.AppendFormat("int({0})", expression.Value ? "1" : "0");
        }

        public override void Visit(DateValueExpression expression)
        {
            // Dates are sent as FILETIME values, the count of 100-nanosecond intervals since 1601,
            // which ToFileTime computes after converting the value to UTC.
            sb.AppendFormat("int({0})", expression.Value.ToFileTime().ToString());
        }

        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);

            sb.Append(":");
            // Only string values get an equals() wrapper, as in title:equals("news"); other values
            // follow the colon directly, as in size:42 or price:float(1.5).
            if (expression.Right is StringValueExpression)
            {
                sb.Append("equals(");
                expression.Right.Accept(this);
                sb.Append(")");
            }
            else
            {
                expression.Right.Accept(this);
            }
        }

        public override void Visit(NotEqualsExpression expression)
        {
            // Rewritten as not(...) around an equals node, so size != 3 renders not(size:3).
            this.Visit(new NotExpression(new EqualsExpression(expression.Left, expression.Right)));
        }

        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);
            // Strict upper bound: size < 10 renders size:range(min,10,to=LT).
            sb.Append(":range(min,");
            expression.Right.Accept(this);
            sb.Append(",to=LT)");
        }

        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            // Strict lower bound: size > 10 renders size:range(10,max,from=GT).
            sb.Append(":range(");
            expression.Right.Accept(this);
            sb.Append(",max,from=GT)");
        }

        public override void Visit(NotExpression expression)
        {
            sb.Append("not(");
            ((Expression)expression.Expression).Accept(this);
            sb.Append(")");
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            // The inclusive bounds here and below differ from the strict ones only in the GE and
            // LE flags.
            expression.Left.Accept(this);
            sb.Append(":range(");
            expression.Right.Accept(this);
            sb.Append(",max,from=GE)");
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            sb.Append(":range(min,");
            expression.Right.Accept(this);
            sb.Append(",to=LE)");
        }

        public override void Visit(IsNullExpression expression)
        {
            throw new NotSupportedException("FAST Search does not support IsNull expressions.");
        }

        public override void Visit(IsNotNullExpression expression)
        {
            throw new NotSupportedException("FAST Search does not support IsNotNull expressions.");
        }

        public override void Visit(KeywordExpression expression)
        {
            // A null property omits the property: prefix.
            if (null != expression.Property)
            {
                this.Visit(expression.Property);
                sb.Append(":");
            }

            sb.Append("string(");
            this.Visit(expression.Phrase);
            // MatchAllWords selects simpleall mode; any other mode falls back to simpleany.
            string word = (expression.Mode == KeywordMode.MatchAllWords) ? "simpleall" : "simpleany";
            // The phrase's UTF-8 bytes, as decimal numbers joined by commas, travel in
            // annotation_class, so ab gives 97,98; the response builder parses them back to find
            // which words a spelling suggestion replaces.
            string losVector = string.Join(",", System.Text.Encoding.UTF8.GetBytes(expression.Phrase.Value).ToList().ConvertAll(b => b.ToString()));
            sb.AppendFormat(",mode=\"{0}\",annotation_class=\"{1}\")", word, losVector);
        }

        public override void Visit(ContainsExpression expression)
        {
            if (null != expression.Property)
            {
                this.Visit(expression.Property);
                sb.Append(":");
            }

            sb.Append("string(");
            // Unlike keywords, contains emits no mode or annotation, as in string("cat").
            this.Visit(expression.Phrase);
            sb.Append(")");
        }

        public override string ToString()
        {
            return sb.ToString();
        }

        public override void Visit(ScopeExpression expression)
        {
            // Scopes are not rendered here; the request builder turns them into contentsource
            // filters itself.
            throw new NotImplementedException("This expression is not supported on Search Server 2010");
        }

        public override void Visit(DefaultScopeExpression expression)
        {
            throw new NotImplementedException("This expression is not supported on Search Server 2010");
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            // Wraps the escaped value in backslash-escaped quotes inside the string literal, so
            // the quote characters themselves reach the backend as part of the string.
            sb.Append(@"""\""");
            sb.Append(expression.Value.Replace("\\", "\\\\").Replace("\"", @"\"""));
            sb.Append(@"\""""");
        }
    }
}
