namespace Jallavik.Cms.Search.Rules
{
    /// <summary>
    /// The host names of one site of a multi-site installation, as MultiSiteRuleManager reads them
    /// from the site folder and caches them per site.
    /// </summary>
    class MultiSiteRuleData
    {
        /// <summary>The site's staging domain.</summary>
        public string StagingDomain { get; set; }

        /// <summary>The site's production domain.</summary>
        public string ProductionDomain { get; set; }
    }
}
