/*
 * Turns a search expression tree into a Solr query string by double dispatch. Each node's Accept
 * calls back the matching Visit overload, and that overload appends its fragment to one shared
 * StringBuilder, so text comes out in tree order: left operand, operator, then right operand. AND,
 * OR and boost nodes wrap their output in parentheses, and comparisons become field:range syntax.
 * Contains and keyword nodes on language-sensitive properties become nested _query_ subqueries
 * with a language prefix. HasBoostExpression records whether any boost was written, and because
 * the builder is never cleared, one instance serves a single query that is read back through
 * ToString after the root is visited.
 */
#region

using System;
using System.Text;
using System.Text.RegularExpressions;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Proxies;
#endregion

namespace Jallavik.Cms.Search.Solr
{
    public class SolrExpressionVisitor : ExpressionVisitor
    {
        #region " priv class"

        /// <summary>
        /// Holds the two local-parameter parser names. ContainsExpression writes them with
        /// nameof(...).ToLower(), so the member names Field and Query, not the constant values,
        /// produce the emitted text field and query.
        /// </summary>
        private static class ParserType
        {
            public const string Field = "field";
            public const string Query = "query";
        }

        #endregion

        #region " Constants"

        /// <summary>
        /// Matches any single whitespace character. A string value containing one is emitted inside
        /// double quotes so Solr reads it as one phrase rather than separate terms.
        /// </summary>
        private const string WhitespacePattern = "\\s";
        #endregion
        #region " Private Members "

        /// <summary>
        /// Receives every fragment in visiting order. ToString trims it, and nothing clears it
        /// between queries.
        /// </summary>
        private readonly StringBuilder sb;
        /// <summary>
        /// Language number written before the separator in language-sensitive subqueries. Zero or
        /// less writes nothing before the separator.
        /// </summary>
        private int language;
        #endregion

        #region " Public Properties "

        /// <summary>
        /// Becomes true when a BoostExpression is visited or a contains phrase ends in a caret
        /// weight, and nothing sets it back to false.
        /// </summary>
        public bool HasBoostExpression { get; private set; }

        #endregion

        #region " Constructors "
        /// <summary>
        /// Matches a value that ends in a caret followed by a number, such as shoes^2.5 or
        /// title^.5. GetBoostWeightValue tests this first to decide whether to strip anything.
        /// </summary>
        private Regex SolrBoostRegex = new Regex("^(.)*((\\^){1}(\\d*\\.?\\d+))$");
        private Regex SolrBoostWeightRegex = new Regex("(\\d*\\.?\\d+)$");

        public SolrExpressionVisitor(int language) : base()
        {
            this.sb = new StringBuilder();
            this.language = language;
        }

        #endregion

        #region " Public Methods "
        /// <summary>
        /// Entry point for any node: Accept dispatches back to the overload for the node's concrete
        /// type, and the PropertyExpression overload below relies on the same step to reach the
        /// typed property overloads.
        /// </summary>
        public override void Visit(Jallavik.Cms.Search.Expressions.Expression expression)
        {
            expression.Accept(this);
        }

        /// <summary>
        /// Emits (left AND right), and the parentheses keep nesting as in the tree. For example,
        /// And(a:1, Or(b:2, c:3)) gives (a:1 AND (b:2 OR c:3)).
        /// </summary>
        public override void Visit(AndExpression expression)
        {
            this.sb.Append("(");
            expression.Left.Accept(this);
            this.sb.Append(" AND ");
            expression.Right.Accept(this);
            this.sb.Append(")");
        }

        public override void Visit(OrExpression expression)
        {
            this.sb.Append("(");
            expression.Left.Accept(this);
            this.sb.Append(" OR ");
            expression.Right.Accept(this);
            this.sb.Append(")");
        }

        public override void Visit(PropertyExpression expression)
        {
            expression.Accept(this);
        }

        public override void Visit(DecimalPropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(IntegerPropertyExpression expression)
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

        public override void Visit(StringPropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(IntegerValueExpression expression)
        {
            string value = SolrFormatter.GetValue(expression.Value);
            this.sb.Append(value);
        }

        /// <summary>
        /// A value with whitespace, such as red shoes, is formatted with true and wrapped in double
        /// quotes. A single word is formatted with false and written bare, and the quoted-string
        /// overload below follows the same rule.
        /// </summary>
        public override void Visit(StringValueExpression expression)
        {
            if (Regex.IsMatch(expression.Value, WhitespacePattern))
            {
                var value = SolrFormatter.GetValue(expression.Value, true);
                sb.AppendFormat("\"{0}\"", value);
            }
            else
            {
                var value = SolrFormatter.GetValue(expression.Value, false);
                sb.AppendFormat("{0}", value);
            }
        }

        public override void Visit(QuotedStringValueExpression expression)
        {
            if (Regex.IsMatch(expression.Value, WhitespacePattern))
            {
                var value = SolrFormatter.GetValue(expression.Value, true);
                sb.AppendFormat("\"{0}\"", value);
            }
            else
            {
                var value = SolrFormatter.GetValue(expression.Value, false);
                sb.AppendFormat("{0}", value);
            }
        }

        public override void Visit(DecimalValueExpression expression)
        {
            this.sb.Append(SolrFormatter.GetValue(expression.Value));
        }

        public override void Visit(BooleanValueExpression expression)
        {
            this.sb.Append(SolrFormatter.GetValue(expression.Value));
        }

        /// <summary>
        /// Dates are always wrapped in double quotes, whatever text the formatter returns.
        /// </summary>
        public override void Visit(DateValueExpression expression)
        {
            this.sb.Append("\"");
            this.sb.Append(SolrFormatter.GetValue(expression.Value));
            this.sb.Append("\"");
        }

        /// <summary>
        /// Produces field:value, such as title:shoes, with the property visited first so its name
        /// comes before the colon.
        /// </summary>
        public override void Visit(EqualsExpression expression)
        {
            expression.Left.Accept(this);
            this.sb.Append(":");
            expression.Right.Accept(this);
        }

        /// <summary>
        /// Writes a leading minus for exclusion, padded with spaces so it stays apart from
        /// neighbouring text. ToString trims those spaces when the NOT starts or ends the query.
        /// </summary>
        public override void Visit(NotExpression expression)
        {
            this.sb.Append(" -");
            expression.Expression.Accept(this);
            this.sb.Append(" ");
        }

        public override void Visit(NotEqualsExpression expression)
        {
            throw new NotSupportedException("The 'NotEqualsExpression' is not supported by this provider.");
        }

        public override void Visit(IsNullExpression expression)
        {
            throw new NotSupportedException("The 'IsNullExpression' is not supported by this provider.");
        }

        /// <summary>
        /// Produces (left^right), such as (title:shoes^2), and marks the query as boosted.
        /// </summary>
        public override void Visit(BoostExpression expression)
        {
            this.sb.Append("(");
            expression.Left.Accept(this);
            this.sb.Append("^");
            expression.Right.Accept(this);
            this.sb.Append(")");

            this.HasBoostExpression = true;
        }

        /// <summary>
        /// Curly braces make the Solr range exclusive, so price &lt; 10 becomes price:{* TO 10}.
        /// The OrEquals variants below use square brackets for inclusive bounds.
        /// </summary>
        public override void Visit(LessThanExpression expression)
        {
            expression.Left.Accept(this);
            this.sb.Append(":{* TO ");
            expression.Right.Accept(this);
            this.sb.Append("}");
        }

        public override void Visit(GreaterThanExpression expression)
        {
            expression.Left.Accept(this);
            this.sb.Append(":{");
            expression.Right.Accept(this);
            this.sb.Append(" TO *}");
        }

        public override void Visit(LessThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            this.sb.Append(":[* TO ");
            expression.Right.Accept(this);
            this.sb.Append("]");
        }

        public override void Visit(GreaterThanOrEqualsExpression expression)
        {
            expression.Left.Accept(this);
            this.sb.Append(":[");
            expression.Right.Accept(this);
            this.sb.Append(" TO *]");
        }

        public override void Visit(IsNotNullExpression expression)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Rewrites a keyword search as a contains search of the same phrase against
        /// SearchSolrProperty.Default.
        /// </summary>
        public override void Visit(KeywordExpression expression)
        {
            ContainsExpression containsExpression = new ContainsExpression(SearchSolrProperty.Default, expression.Phrase);

            Visit(containsExpression as ContainsExpression);
        }

        /// <summary>
        /// Writes nothing when the phrase is not a string value expression. Otherwise it strips any
        /// boost weight, emits either a nested _query_ subquery or plain field:value, and appends
        /// the weight last.
        /// </summary>
        public override void Visit(ContainsExpression expression)
        {
            var value = expression.Phrase as ValueExpression<string>;

            if (null != value)
            {
                Jallavik.Cms.Search.Expressions.PropertyExpression property = expression.Property;
                if (null == property)
                {
                    property = SearchSolrProperty.Default;
                }

                // This strips the "^n" suffix from value.Value in place, mutating the expression,
                // so later visits see the value without the boost. HasBoostExpression is then
                // set when a weight is found, keeping a true set by an earlier BoostExpression.
                string solrBoostWeightValue = GetBoostWeightValue(value);
                this.HasBoostExpression = this.HasBoostExpression || !string.IsNullOrEmpty(solrBoostWeightValue);

                // As an example, take language 3, property title and the formatted unquoted value
                // shoe*. This gives _query_:"{!query f=title}3|shoe*", and without the star the
                // parser name would be field.
                if (this.IsLanguageSensitive(property, value))
                {
                    bool parseSpaces = value is QuotedStringValueExpression;
                    string finalValue = SolrFormatter.GetValue(value.Value, parseSpaces);

                    // A star in the formatted value selects the query parser only for unquoted
                    // values. Quoted phrases always use the field parser.
                    if (IsWildCardQuery(finalValue)&&!parseSpaces)
                    {
                        this.sb.Append("_query_:\"{!").Append(nameof(ParserType.Query).ToLower()).Append(" f=");
                    }
                    else
                    {
                        this.sb.Append("_query_:\"{!").Append(nameof(ParserType.Field).ToLower()).Append(" f=");
                    }
                    property.Accept(this);
                    this.sb.Append("}");
                    // With language zero or less the prefix is empty, leaving only the separator,
                    // as in |shoes.
                    var languageFilter = $"{(this.language > 0 ? this.language.ToString() : "")}|";
                    this.sb.AppendFormat("{0}{1}{2}", languageFilter, finalValue, "\"");
                }
                else
                {
                    // Properties that are not language sensitive fall back to field:value, where
                    // the value overloads add quotes around values containing whitespace.
                    property.Accept(this);
                    this.sb.Append(":");
                    value.Accept(this); 
                }


                // The weight removed earlier is added after the whole clause, as in title:shoes^2.
                if (!string.IsNullOrEmpty(solrBoostWeightValue))
                {
                    this.sb.Append("^" + solrBoostWeightValue);

                }


            }
        }

        public override void Visit(ScopeExpression expression)
        {
            throw new NotSupportedException("The 'ScopeExpression' is not supported by this provider.");
        }

        public override void Visit(DefaultScopeExpression expression)
        {
            throw new NotSupportedException("The 'DefaultScopeExpression' is not supported by this provider.");
        }

        public override void Visit(BooleanMultiValuePropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(DateMultiValuePropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(DecimalMultiValuePropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(IntegerMultiValuePropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override void Visit(StringMultiValuePropertyExpression expression)
        {
            this.sb.Append(expression.Name);
        }

        public override string ToString()
        {
            return sb.ToString().Trim();
        }

        #endregion

        #region " Private Methods "

        /// <summary>
        /// True only when SearchSolrProperty reports the property as language sensitive and the
        /// value is a string value expression.
        /// </summary>
        private bool IsLanguageSensitive(Jallavik.Cms.Search.Expressions.PropertyExpression property, Jallavik.Cms.Search.Expressions.Expression value)
        {
            return SearchSolrProperty.IsLanguageSensitive(property) && value is ValueExpression<string>;
        }

        private bool IsWildCardQuery(string query)
        {
            if(query.IndexOf('*')>-1)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// For shoes^2.5 this returns 2.5 and leaves the expression's Value as shoes. A value with
        /// no trailing weight is left alone, and an empty string is returned.
        /// </summary>
        private string GetBoostWeightValue(ValueExpression<string> expression)
        {           

            var isBoostRegex = SolrBoostRegex.IsMatch(expression.Value);
             string boostValue = string.Empty;
            if (isBoostRegex)
            {
               
               boostValue = SolrBoostWeightRegex.Match(expression.Value).Value;
                //Expression has Solr Boosting rules. Removing the boosting rule from the value.
                 expression.Value = expression.Value.Substring(0, expression.Value.LastIndexOf("^"));
            }
            return boostValue;
        }


        #endregion
    }
}
