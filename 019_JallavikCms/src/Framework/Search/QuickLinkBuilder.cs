/*
 * Builds quicklink URLs from search result data for the current request's site, and turns those
 * absolute URLs back into site-relative paths. Both directions choose the staging or production
 * domain from the request and fall back to the request's host URL when that domain is blank.
 * Scheme, host, port and site path are assembled through ResultUrlBuilder. GetRelativeQuicklink
 * removes exactly the prefix that GetHostNameAndSitePath produces, so its result depends on that
 * prefix matching what BuildAbsoluteUrl produced for the same request.
 */
using System;
using Jallavik.Cms.Search;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Search
{
    /// <summary>
    /// A re-usable utility class for generating relative and absolute quicklinks.
    /// </summary>

    public static class QuickLinkBuilder
    {
        static QuickLinkBuilder()
        {
        }

        /// <summary>
        /// Returns an empty string unless the result has both a QuickLink and a SiteId column. A
        /// quicklink "/page.aspx?id=5" under site path "/site1/" becomes the path
        /// "site1/page.aspx?id=5" on the chosen origin. With an empty site path, only the quicklink
        /// is used.
        /// </summary>
        public static string GetAbsoluteQuicklink(Jallavik.Cms.Search.SearchResultData result, EkRequestInformation requestInformation, string stagingDomain, string productionDomain)
        {
            string output = string.Empty;
            if (result.HasColumn(SearchContentProperty.QuickLink) && result.HasColumn(SearchContentProperty.SiteId))
            {
                string quicklink = result[SearchContentProperty.QuickLink].TrimStart('/');
                
                bool isStaging = requestInformation.IsStaging;

                var siteId = result[SearchContentProperty.SiteId];

                string origin = (isStaging) ? stagingDomain : productionDomain;
                
                if (string.IsNullOrWhiteSpace(origin))
                {
                    origin = requestInformation.HostUrl;
                }

                var segments = new System.Collections.Generic.List<string>();

                var sitepath = requestInformation.SitePath.Trim('/', '\\');
                if (!string.IsNullOrWhiteSpace(sitepath))
                {
                    segments.Add(sitepath);
                }

                segments.Add(quicklink);

                output = BuildAbsoluteUrl(origin, string.Join("/", segments), requestInformation);
            }

            return output;
        }

        public static string GetRelativeQuicklink(string absoluteUrl, long siteId, EkRequestInformation requestInformation, string stagingDomain, string productionDomain)
        {
            string output = absoluteUrl;
            // An empty input is returned unchanged.
            if (absoluteUrl.Length > 0)
            {
                string origin = requestInformation.IsStaging ? stagingDomain : productionDomain;
                if (string.IsNullOrWhiteSpace(origin))
                {
                    origin = requestInformation.HostUrl;
                }

                var sitepath = requestInformation.SitePath.Trim('/', '\\');

                // Removes the scheme, host, optional port and site path, then replaces the leading
                // slashes with a single backslash. With site path "site1", a URL on the same
                // origin ending in "/site1/page.aspx" comes back as "\page.aspx".
                output = output.Replace(GetHostNameAndSitePath(origin, sitepath, requestInformation), string.Empty);
                output = "\\" + output.TrimStart('\\', '/');
            }

            return output;
        }


        public static string BuildAbsoluteUrl(string host, string path, EkRequestInformation requestInformation)
        {
            var uriQuery = new ResultUrlBuilder();
            uriQuery.Host = host;
            uriQuery.RelativePath = path;

            // An HttpsProtocol of "on", in any letter case, selects https and the SSL port. Any
            // other value selects http and the plain port.
            if (requestInformation.HttpsProtocol.ToLower() == "on")
            {
                uriQuery.Scheme = Uri.UriSchemeHttps;
                uriQuery.Port = ConvertPort(requestInformation.HostSSLPort, 443);
            }
            else
            {
                uriQuery.Scheme = Uri.UriSchemeHttp;
                uriQuery.Port = ConvertPort(requestInformation.HostPort, 80);
            }

            return uriQuery.ToString();
        }

        public static string GetHostNameAndSitePath(string host, string sitepath, EkRequestInformation requestInformation)
        {
            var uriQuery = new ResultUrlBuilder();
            uriQuery.Host = host;
            uriQuery.RelativePath = sitepath;

            if (requestInformation.HttpsProtocol.ToLower() == "on")
            {
                uriQuery.Scheme = Uri.UriSchemeHttps;
                uriQuery.Port = ConvertPort(requestInformation.HostSSLPort, 443);
            }
            else
            {
                uriQuery.Scheme = Uri.UriSchemeHttp;
                uriQuery.Port = ConvertPort(requestInformation.HostPort, 80);
            }

            return uriQuery.ToString();
        }

        /// <summary>
        /// Returns -1 for a blank, non-numeric, zero or negative port, and for the scheme's default
        /// port; UriBuilder leaves the port out of the URL when it is -1. For example, "8080"
        /// against default 80 gives 8080, and "443" against 443 gives -1.
        /// </summary>
        private static int ConvertPort(string port, int defaultPort)
        {
            int output = -1;
            int port_number;

            if (!String.IsNullOrWhiteSpace(port) && Int32.TryParse(port, out port_number) && port_number > 0 && port_number != defaultPort)
            {
                output = port_number;
            }
            
            return output;
        }
    }
}
