/*
 * Puts the request's site path in front of a result's product image URL. A single site gets a
 * root-relative path. Multi-site turns relative URLs into absolute ones on the result site's
 * staging or production domain, and already absolute URLs are left as they are. Results with no
 * image URL or no site id are skipped.
 */
using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Rules
{
    /// <summary>
    /// The Multi Site Image Url Result Rule
    /// </summary>
    public class MultiSiteImageUrlResultRule : UrlResultRule
    {
        public MultiSiteImageUrlResultRule(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Processes a <see cref="SearchResultData"/> item and modifies the result if necessary
        /// </summary>
        /// <param name="result"></param>
        public override void Process(SearchResultData result)
        {
            if (result.HasColumn(SearchECommerceProperty.ImageUrl) 
                && result.HasColumn(SearchContentProperty.SiteId)
                && !string.IsNullOrWhiteSpace(result[SearchECommerceProperty.ImageUrl]))
            {
                string imageUrl = result[SearchECommerceProperty.ImageUrl];
                imageUrl = imageUrl.TrimStart('/');
                var urlSegments = new System.Collections.Generic.List<string>();
                // A site path of "/" trims to empty and adds no segment.
                string siteSegment = RequestInformation.SitePath.Trim('/', '\\');
                if (!string.IsNullOrWhiteSpace(siteSegment))
                {
                    urlSegments.Add(siteSegment);
                }
                urlSegments.Add(imageUrl);
				// Single site returns just the path.
				if (ObjectFactory.GetSite(RequestInformation).IsMultiSite() == false)
				{
					// Example: site path "/cms/" and image URL "/images/a.png" give
					// "/cms/images/a.png".
					result[SearchECommerceProperty.ImageUrl] = "/" + string.Join("/", urlSegments);
				}
				else
				{
					// Multi-site returns a hyperlink.
					Uri url;
					// Only URLs that do not parse as absolute are rewritten.
					if (!Uri.TryCreate(imageUrl, UriKind.Absolute, out url))
					{
						bool isStaging = RequestInformation.IsStaging;
						long siteId = result[SearchContentProperty.SiteId];
						var multiSiteRule = MultiSiteRuleManager.Create().GetItem(siteId);
						// Staging requests use the site's staging domain. The domains come from a
						// per-site cached lookup.
						string hostName = isStaging ? multiSiteRule.StagingDomain : multiSiteRule.ProductionDomain;
						// If the site has no domain for this environment, the request's own host
						// is used.
						if (string.IsNullOrWhiteSpace(hostName))
                        {
							hostName = RequestInformation.HostUrl;
                        }
						result[SearchECommerceProperty.ImageUrl] = Framework.Search.QuickLinkBuilder.BuildAbsoluteUrl(hostName, string.Join("/", urlSegments), RequestInformation);
					}
				}
            }
        }
    }
}
