/*
 * Maps a result's path from an integrated-search start address to a site URL. It swaps the matched
 * prefix for the mapping's virtual directory and puts the request's site path in front when there
 * is one. A single site gets a relative path. Multi-site builds an absolute URL on the request
 * host. Both Path and QuickLink receive the same value. The mapping list is fetched once per rule
 * instance and then shared by every result it processes.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Search.Expressions;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.Search.Rules
{
    /// <summary>
    /// The Integrated Search path result rule
    /// </summary>
    public class IntegratedSearchPathResultRule : UrlResultRule
    {
        private IIntegratedSearchMapping _mappingManager;
        /// <summary>
        /// Loaded through the mapping manager on first read. A null or empty list makes Process
        /// leave every result unchanged.
        /// </summary>
        private List<IntegratedSearchMappingData> _mappings;

        /// <summary>
        /// Initializes a new instance of the <see cref="IntegratedSearchPathResultRule"/> class.
        /// </summary>
        /// <param name="requestInformation">The Jallavik Request Information.</param>
        public IntegratedSearchPathResultRule(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        private IIntegratedSearchMapping MappingManager
        {
            get
            {
                if (_mappingManager == null)
                {
                    _mappingManager = ObjectFactory.GetIntegratedSearchMapping();
                }
                return _mappingManager;
            }
        }

        private List<IntegratedSearchMappingData> Mappings
        {
            get
            {
                if (_mappings == null)
                {
                    _mappings = MappingManager.Get();
                }
                return _mappings;
            }
        }

        /// <summary>
        /// Processes a <see cref="SearchResultData"/> item and modifies the result if necessary.
        /// </summary>
        /// <param name="result"></param>
        public override void Process(SearchResultData result)
        {
            if (Mappings != null && Mappings.Count > 0 && result.HasColumn(SearchContentProperty.Path))
            {
                string path = result[SearchContentProperty.Path];
                if (!string.IsNullOrWhiteSpace(path))
                {
                    // The comparison ignores case, and the first mapping in list order whose start
                    // address prefixes the path wins.
                    var match = Mappings.Find(m => path.ToLower().StartsWith(m.StartAddress.ToLower()));
                    if (match != null)
                    {
                        // The segments are lowercased and have slashes and backslashes trimmed
                        // from their ends, so the join below adds exactly one slash between them.
                        var segments = new List<string>();
                        if (!string.IsNullOrWhiteSpace(RequestInformation.SitePath))
                        {
                            segments.Add(RequestInformation.SitePath.ToLower().Trim('/', '\\'));
                        }
                        segments.Add(match.VirtualDirectory.ToLower().Trim('/', '\\'));
                        segments.Add(path.ToLower().Replace(match.StartAddress.ToLower(), string.Empty).Trim('/', '\\'));
						// Single site returns just the path.
						if (ObjectFactory.GetSite(RequestInformation).IsMultiSite() == false)
						{
							if (result.HasColumn(SearchContentProperty.Path))
							{
								// For the example above, the single-site result is
								// "cms/shared/report.pdf", which has no leading slash.
								result[SearchContentProperty.Path] = string.Join("/", segments);
							}
							if (result.HasColumn(SearchContentProperty.QuickLink))
							{
								result[SearchContentProperty.QuickLink] = string.Join("/", segments);
							}
						}
						else
						{
							// Multi-site returns a hyperlink.
							string HostName = Framework.Search.QuickLinkBuilder.BuildAbsoluteUrl(RequestInformation.HostUrl, string.Join("/", segments), RequestInformation);
							// Multi-site builds one absolute URL from the request's host and the
							// joined segments, and writes it to both columns.
							if (result.HasColumn(SearchContentProperty.Path))
							{
								result[SearchContentProperty.Path] = HostName;
							}
							if (result.HasColumn(SearchContentProperty.QuickLink))
							{
								result[SearchContentProperty.QuickLink] = HostName;
							}
						}
                    }
                }
            }
        }
    }
}
