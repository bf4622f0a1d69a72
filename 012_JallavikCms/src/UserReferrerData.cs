/*
 * Wraps a referring URL and derives from it the host, whether it came from a search engine, which
 * engine, and the search terms. Host strips the scheme and path; SearchEngineType matches
 * substrings of that host; IsFromSearchEngine and SearchTerms share one regex that finds a q=
 * query parameter.
 */
using System;
using System.Text.RegularExpressions;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    [Serializable]
    public class UserReferrerData
    {
        public UserReferrerData() { }

        public UserReferrerData(string url)
        {
            this.Url = url;
        }

        public string Url { get; set; }

        public bool IsFromSearchEngine
        {
            get
            {
                // A null Url throws NullReferenceException here, whereas Host returns "" for null.
                string url = this.Url.ToLowerInvariant();
                return _rxSearchTerm.IsMatch(url);
            }
        }

        public EkEnumeration.SearchEngineType SearchEngineType
        {
            get
            {
                string h = this.Host;

                if (string.IsNullOrEmpty(h))
                {
                    return EkEnumeration.SearchEngineType.Unknown;
                }

                if (h.IndexOf("google") > -1)
                {
                    return EkEnumeration.SearchEngineType.Google;
                }

                if (h.IndexOf("bing") > -1)
                {
                    return EkEnumeration.SearchEngineType.Bing;
                }

                if (h.IndexOf("yahoo") > -1)
                {
                    return EkEnumeration.SearchEngineType.Yahoo;
                }

                return EkEnumeration.SearchEngineType.Other;
            }
        }

        public string SearchTerms
        {
            get
            {
                string terms = string.Empty;
                Match m = _rxSearchTerm.Match(this.Url);
                if (m.Success)
                {
                    terms = m.Groups[1].Value;
                }
                // Plus signs become spaces but percent-encoding is kept: "?q=red+shoes%21" gives
                // "red shoes%21". No match returns "".
                return terms.Replace("+", " ");
            }
        }

        public string Host
        {
            get
            {
                string url = this.Url;

                if (!string.IsNullOrEmpty(url))
                {
                    // Only lowercase schemes are removed, and any port stays part of the returned
                    // host.
                    url = url.Replace("http://", "");
                    url = url.Replace("https://", "");
                    int slashIndex = url.IndexOf('/');
                    if (slashIndex > -1)
                    {
                        url = url.Substring(0, slashIndex);
                    }
                    return url;
                }

                return "";
            }
        }

        private static Regex
            _rxSearchTerm = new Regex(@"[?&]q=([^&#]+)", RegexOptions.Compiled | RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);
    }
}
