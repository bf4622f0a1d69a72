/*
 * Checks that the search property operators build an expression tree of And, Or, Eq and Contains
 * nodes, by walking the tree with TreeWriter and comparing the text it writes. TreeWriter relies
 * on double dispatch: Visit(Expression) calls Accept, and each node calls back the Visit overload
 * for its own type. Binary nodes come out as Name(left,right), properties as their names and
 * integers as their values. The resolver and provider classes are the test implementations that
 * App.config maps.
 */
using System.Text;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Xunit;

namespace Jallavik.Cms.Tests
{
    /// <summary>
    /// The property name resolver that App.config maps: names stay as they are.
    /// </summary>
    public class TestPropertyNameResolver : IPropertyNameResolver
    {
        public string Resolve(string name, PropertyCategory category, PropertyType type)
        {
            return name;
        }
    }

    /// <summary>
    /// The search provider that App.config maps: the expressions only ask for its type.
    /// </summary>
    public class TestSearchProvider : ISearchProvider
    {
        public SearchResponseData Search(KeywordSearchCriteria criteria) { throw new System.NotSupportedException(); }
        public SearchResponseData Search(AdvancedSearchCriteria criteria) { throw new System.NotSupportedException(); }
    }

    /// <summary>
    /// Writes the tree it walks, e.g. And(Eq(contentid,5),Contains(title,"x")).
    /// </summary>
    internal class TreeWriter : ExpressionVisitor
    {
        public readonly StringBuilder Text = new StringBuilder();

        public override void Visit(Expression expression)
        {
            // Accept selects the typed overload below that matches the node.
            expression.Accept(this);
        }

        /// <summary>
        /// Left is written before right, so the text keeps the order of the operands.
        /// </summary>
        private void Binary(string name, BinaryExpression expression)
        {
            Text.Append(name).Append('(');
            expression.Left.Accept(this);
            Text.Append(',');
            expression.Right.Accept(this);
            Text.Append(')');
        }

        public override void Visit(AndExpression expression) { Binary("And", expression); }
        public override void Visit(OrExpression expression) { Binary("Or", expression); }
        public override void Visit(EqualsExpression expression) { Binary("Eq", expression); }
        public override void Visit(IntegerPropertyExpression expression) { Text.Append(expression.Name); }
        public override void Visit(StringPropertyExpression expression) { Text.Append(expression.Name); }
        public override void Visit(IntegerValueExpression expression) { Text.Append(expression.Value); }

        public override void Visit(ContainsExpression expression)
        {
            Text.Append("Contains(");
            expression.Property.Accept(this);
            // The phrase must be a QuotedStringValueExpression, or the cast throws; the quotes are
            // added here and the value is written as it is.
            Text.Append(",\"").Append(((QuotedStringValueExpression)expression.Phrase).Value).Append("\")");
        }
    }

    [Collection("ObjectFactory")]
    public class SearchExpressionTests
    {
        [Fact]
        public void AndOrContainsBuildTheTreeTheVisitorWalks()
        {
            // The parentheses make the Or the left child of the And:
            // Or(Eq(contentid,5),Eq(folderid,7)), then Contains(title,"annual report") on the
            // right.
            Expression query = (SearchContentProperty.Id == 5 | SearchContentProperty.FolderId == 7)
                & SearchContentProperty.Title.Contains("annual report");

            var writer = new TreeWriter();
            writer.Visit(query);

            Assert.Equal("And(Or(Eq(contentid,5),Eq(folderid,7)),Contains(title,\"annual report\"))", writer.Text.ToString());
        }
    }
}
