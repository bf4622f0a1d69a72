using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents a logical AND expression.
    /// </summary>
    /// <example>
    /// <code language="csharp">
    /// <![CDATA[
    /// ISearchQuery query = provider.CreateQuery("product");
    /// ISearchCriteria criteria = query.CreateCriteria();
    /// 
    /// IIndexProperty nameProp = library.GetPropertyByName("Name");
    /// IIndexProperty descriptionProp = library.GetPropertyByName("Description");
    /// 
    /// ContainsExpression exp1 = new ContainsExpression(nameProp, "Jallavik");
    /// ContainsExpression exp2 = new ContainsExpression(descriptionProp, "CMS");
    /// 
    /// AndExpression query = new AndExpression(exp1, exp2);
    /// 
    /// criteria.Add(query);
    /// 
    /// results = criteria.Execute();
    /// ]]>
    /// </code>
    /// <code language="vbnet">
    /// <![CDATA[
    /// Criteria = Query.CreateCriteria()
    /// 
    /// Dim nameProp = library.GetPropertyByName("Name");
    /// Dim descriptionProp = library.GetPropertyByName("Description");
    /// 
    /// Dim exp1 As New ContainsExpression(nameProp, "Jallavik");
    /// Dim exp2 As New ContainsExpression(descriptionProp, "CMS");
    /// 
    /// Dim criteriaExpression As New AndExpression(exp1, exp2);
    /// 
    /// Criteria.Add(criteriaExpression);
    /// 
    /// results = criteria.Execute();
    /// ]]>
    /// </code>
    /// </example>
    [Serializable]
    [DataContract]
    public class AndExpression : BinaryExpression
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public AndExpression() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="AndExpression"/> class.
        /// </summary>
        /// <param name="left">An search expression.</param>
        /// <param name="right">An search expression.</param>
        /// <example>
        /// <code language="csharp">
        /// <![CDATA[
        /// ISearchQuery query = provider.CreateQuery("product");
        /// ISearchCriteria criteria = query.CreateCriteria();
        /// 
        /// IIndexProperty titleProp = library.GetPropertyByName("Title");
        /// IIndexProperty locationProp = library.GetPropertyByName("Location");
        /// 
        /// PropertyExpression titleQuery = new ContainsExpression("vendor", titleProp); 
        /// PropertyExpression locationQuery = new ContainsExpression("Orlando", locationProp);
        /// ContainsExpression personPhraseQuery = new ContainsExpression("person");
        /// OrExpression exOregister = new OrExpression(titleQuery, locationQuery);
        /// AndExpression compositeQuery = new AndExpression(personPhraseQuery, exOregister); 
        /// 
        /// criteria.Add(compositeQuery);
        /// 
        /// results = criteria.Execute();
        /// ]]>
        /// </code>
        /// <code language="vbnet">
        /// <![CDATA[
        /// Criteria = Query.CreateCriteria()
        /// 
        /// Dim titleProp = library.GetPropertyByName("Title");
        /// Dim locationProp = library.GetPropertyByName("Location");
        /// 
        /// Dim titleQuery As New ContainsExpression("vendor", titleProp)
        /// Dim locationQuery As New ContainsExpression("Orlando", locationProp)
        /// Dim personPhraseQuery As New ContainsExpression("person")
        /// Dim exOregister As New OrExpression(titleQuery, locationQuery)
        /// Dim compositeQuery As New AndExpression(personPhraseQuery, exOregister)
        /// 
        /// Criteria.Add(compositeQuery)
        /// 
        /// results = criteria.Execute()
        /// ]]>
        /// </code>
        /// </example>
        public AndExpression(Expression left, Expression right)
        {
            // Neither operand is checked, so null operands pass through to whatever visitor later
            // walks the tree.
            this.Left = left;
            this.Right = right;
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(ExpressionVisitor visitor)
        {
            // Double dispatch: the overload of Visit is chosen at compile time from this concrete
            // type, which lets the visitor treat AND differently from other binary nodes.
            visitor.Visit(this);
        }
    }
}
