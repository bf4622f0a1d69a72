namespace Jallavik.Cms.Search.SearchServer
{
    using Jallavik.Cms.Search.Expressions;
    using Jallavik.Cms.Search.SS2010;

    /// <summary>
    /// The keyword transform of Search Server: SharePoint 2010's, with scopes written as tests of the
    /// content source property (SearchType.ScopePropertyName), as the builder's own scope query and
    /// the full-text transform write them.
    /// </summary>
    internal class SearchServerKeywordTransformVisitor : SS2010KeywordTransformVisitor
    {
        private readonly SharePointScopeResolver scopeResolver;

        public SearchServerKeywordTransformVisitor(int languageId)
            : base(languageId)
        {
            this.scopeResolver = new SharePointScopeResolver(new SearchServerSettingsManager().GetItem());
        }

        public override void Visit(ScopeExpression expression)
        {
            this.Tree = new EqualsExpression(new StringPropertyExpression(SearchType.ScopePropertyName), new StringValueExpression(this.scopeResolver.Resolve(expression)));
        }

        public override void Visit(DefaultScopeExpression expression)
        {
            this.Visit((ScopeExpression)expression);
        }
    }
}
