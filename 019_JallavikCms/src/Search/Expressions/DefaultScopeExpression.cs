using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search.Expressions
{
    /// <summary>
    /// Represents the default site, allowing you to get search results for content
    /// not associated with a site.
    /// </summary>
    /// <example>
    /// <code language="csharp">
    /// <![CDATA[
    /// ISearchContentProvider catalog = LoadCatalog();
    /// 
    /// ISearchQuery query = catalog.CreateQuery();
    /// 
    /// criteria = query.CreateCriteria();
    /// 
    /// ScopeExpression scope = new DefaultScopeExpression();
    /// 
    /// criteria.Scope.Add(scope);
    /// 
    /// SearchResponse results = criteria.Execute();
    /// ]]>
    /// </code>
    /// </example>
    [Serializable]
    [DataContract]
    public sealed class DefaultScopeExpression : ScopeExpression
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Search.Expressions.DefaultScopeExpression"/> class.
        /// </summary>
        public DefaultScopeExpression()
            : base("DEFAULT")
        {
        }

        /// <summary>
        /// Accepts the specified visitor.
        /// </summary>
        /// <param name="visitor">The visitor.</param>
        public override void Accept(ExpressionVisitor visitor)
        {
            // This is sealed and always built with the scope name "DEFAULT"; visitors get its own
            // overload so that it can be told apart from a named scope.
            visitor.Visit(this);
        }
    }
}
