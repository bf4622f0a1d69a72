namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Settings.UrlAliasing.Extensions;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Common;
    using Jallavik.Cms;
    using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;

    /// <summary>
    /// Drops cached pattern aliases after a pattern changes so lookups do not keep serving the old
    /// mapping.
    /// </summary>
    public class RegExAliasStrategy : UrlAliasingStrategy
    {
        public override void OnAfterUpdateRegExAlias(UrlAliasRegExData data, CmsEventArgs eventArgs)
        {
            // The base hook runs first, then the cache entry is cleared.
            base.OnAfterUpdateRegExAlias(data, eventArgs);
            // Key format is site id, underscore, expression; for site 5 and pattern "^/a" the key
            // is "regExAlias:5_^/a".
            Context.Cache.Invalidate("regExAlias:" + data.SiteId + "_" + data.Expression);
        }

        public override void OnAfterDeleteRegExAlias(long id, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteRegExAlias(id, eventArgs);
            // This overload keys by record id, e.g. "regExAlias:42", which differs from the
            // site_expression keys written above.
            Context.Cache.Invalidate("regExAlias:" + id);
        }

#if REGEX_ALIAS_BY_SITE_AND_EXPRESSION
        public override void OnAfterDeleteRegExAlias(long siteId, string expression, CmsEventArgs eventArgs)
        {
            base.OnAfterDeleteRegExAlias(siteId, expression, eventArgs);
            Context.Cache.Invalidate("regExAlias:" + siteId + "_" + expression);
        }
#endif
    }

}
