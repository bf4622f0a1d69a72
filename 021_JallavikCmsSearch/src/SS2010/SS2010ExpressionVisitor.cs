/*
 * Walks a SelectExpression in a fixed order: the property list first, then the WHERE reached
 * through its FROM, then ORDER BY. Each part is written with the inherited
 * FullTextSqlExpressionVisitor helpers.
 */
namespace Jallavik.Cms.Search.SS2010
{
    using Jallavik.Cms.Search.MSCommon;
    using Jallavik.Cms.Search.SS2010.Expressions;

    /// <summary>
    /// Writes a full-text query tree (SELECT, FROM, WHERE, ORDER BY) as the full-text SQL the query
    /// service runs.
    /// </summary>
    internal class SS2010ExpressionVisitor : FullTextSqlExpressionVisitor
    {
        public void Visit(SelectExpression expression)
        {
            this.AppendSelect(expression.Properties);
            // A SELECT built without From or OrderBy leaves that part null, and the visitor writes
            // nothing for it.
            if (expression.FromExpression != null)
            {
                expression.FromExpression.Accept(this);
            }

            if (expression.OrderByExpression != null)
            {
                expression.OrderByExpression.Accept(this);
            }
        }

        public void Visit(FromExpression expression)
        {
            // A FROM that never got a Where call adds no WHERE text.
            if (expression.WhereExpression != null)
            {
                expression.WhereExpression.Accept(this);
            }
        }

        public void Visit(WhereExpression expression)
        {
            this.AppendWhere(expression.Tree);
        }

        public void Visit(OrderByExpression expression)
        {
            this.AppendOrderBy(expression.Orders);
        }

        public void Visit(InflectionalStringValueExpression expression)
        {
            // This and the thesaurus overload differ only in the generator word they pass to
            // AppendFormsOf, as in full-text SQL's FORMSOF(INFLECTIONAL, ...) and
            // FORMSOF(THESAURUS, ...).
            this.AppendFormsOf("INFLECTIONAL", expression.Value);
        }

        public void Visit(ThesaurusStringValueExpression expression)
        {
            this.AppendFormsOf("THESAURUS", expression.Value);
        }
    }
}
