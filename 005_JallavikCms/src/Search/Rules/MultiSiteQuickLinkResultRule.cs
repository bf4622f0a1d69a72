/*
 * Puts the request's site path in front of a result's quick link. A single site gets a
 * root-relative path. For multi-site, relative links are handed to the quick-link builder along
 * with the result site's staging and production domains. QuickLinkSiteIdCriteriaRule requests
 * SiteId whenever QuickLink is returned, and that column is what makes this rule run.
 */
using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Rules
{
    /// <summary>
    /// The Multi Site Quick Link Result Rule
    /// </summary>
    public class MultiSiteQuickLinkResultRule : UrlResultRule
    {
        public MultiSiteQuickLinkResultRule(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Processes a <see cref="SearchResultData"/> item and modifies the result if necessary
        /// </summary>
        /// <param name="result"></param>
        public override void Process(SearchResultData result)
        {
            // Results without both columns pass through unchanged.
            if (result.HasColumn(SearchContentProperty.QuickLink) && result.HasColumn(SearchContentProperty.SiteId))
            {
                string quickLink = result[SearchContentProperty.QuickLink];
                var urlSegments = new System.Collections.Generic.List<string>();
                string siteSegment = RequestInformation.SitePath.Trim('/', '\\');
                if (!string.IsNullOrWhiteSpace(siteSegment))
                {
                    urlSegments.Add(siteSegment);
                }
                urlSegments.Add(quickLink.TrimStart('/'));
				// Single site returns just the path.
				if (ObjectFactory.GetSite(RequestInformation).IsMultiSite() == false)
				{
					// Example: site path "/cms/" and quick link "/about" give "/cms/about".
					result[SearchContentProperty.QuickLink] = "/" + string.Join("/", urlSegments);
				}
				else
				{
					// Multi-site returns a hyperlink.
					Uri url;
					// Absolute links are kept. Otherwise both domains are passed on, and the
					// builder chooses between them.
					if (!Uri.TryCreate(quickLink, UriKind.Absolute, out url))
					{
						long siteId = result[SearchContentProperty.SiteId];
						var multiSiteRule = MultiSiteRuleManager.Create().GetItem(siteId);
						result[SearchContentProperty.QuickLink] = Framework.Search.QuickLinkBuilder.GetAbsoluteQuicklink(result, this.RequestInformation,
							multiSiteRule.StagingDomain, multiSiteRule.ProductionDomain);
					}
				}
			}
        }
    }
}
