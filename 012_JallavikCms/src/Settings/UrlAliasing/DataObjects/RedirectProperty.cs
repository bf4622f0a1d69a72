namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    /// <summary>State bag of properties whose values can specified in searches and selections.</summary>
    /// <param><seealso cref="RedirectCriteria"/></param>
    public enum RedirectProperty
    {
        /// <summary>
        /// Redirect fields that criteria can filter and sort on.
        /// </summary>
        Id,
        Active,
        SiteId,
        SourceURL,
        Target,
        StatusCode,
        // Another name callers use for the same property.
        TargetURL = Target
    }
}
