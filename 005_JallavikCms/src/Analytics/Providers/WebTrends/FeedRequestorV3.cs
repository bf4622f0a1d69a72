/*
 * Fetches a profile's report definitions as JSON over HTTP and keeps the parsed list in the
 * ASP.NET runtime cache under Name. As in the XML requestor, the credentials live in a
 * TokenRequestor behind forwarding properties. RequestReportDefinition reads the cache and, on a
 * miss, calls GetFeed, which downloads the text and wraps it so that Json.NET can reach the items
 * under a "reportdefinition" key. The list is then mapped, sorted by category in descending order
 * and cached for the interval WebTrendsProviderV3 reports, capped at one day. Errors in either
 * method are logged and rethrown as a plain Exception carrying the message.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Jallavik.Cms.Analytics.Provider;
using Newtonsoft.Json.Linq;

namespace Jallavik.Cms.Analytics.Providers.WebTrends
{
    public class FeedRequestorV3
    {
        private readonly TokenRequestor _tokenRequestor;

        /// <summary>
        /// Cache key; profileId is not part of it, so any call with the same Name gets the cached
        /// list whatever the profile.
        /// </summary>
        public string Name { get; set; }

        public FeedRequestorV3()
        {
            _tokenRequestor = new TokenRequestor();
        }

        public FeedRequestorV3(string email, string password, string endpoint) : this()
        {
            _tokenRequestor.Username = email;
            _tokenRequestor.Password = password;
            _tokenRequestor.Endpoint = endpoint;
        }

        public FeedRequestorV3(string email, string password, string endpoint, string useraccount) : this()
        {
            _tokenRequestor.Username = email;
            _tokenRequestor.Password = password;
            _tokenRequestor.Endpoint = endpoint;
            _tokenRequestor.UserAccount = useraccount;
        }

        public string Username
        {
            get
            {
                return _tokenRequestor.Username;
            }
            set
            {
                _tokenRequestor.Username = value;
            }
        }

        public string Password
        {
            get
            {
                return _tokenRequestor.Password;
            }
            set
            {
                _tokenRequestor.Password = value;
            }
        }

        public string UserAccount
        {
            get
            {
                return _tokenRequestor.UserAccount;
            }
            set
            {
                _tokenRequestor.UserAccount = value;
            }
        }

        public string Endpoint
        {
            get
            {
                return _tokenRequestor.Endpoint;
            }
            set
            {
                _tokenRequestor.Endpoint = value;
            }
        }

        public List<ReportDefinition> RequestReportDefinition(string profileId)
        {
            // Created on each call only to read the cache interval further down.
            WebTrendsProviderV3 provider = new WebTrendsProviderV3();
            // A miss leaves returnValue null, which triggers the fetch below.
            var returnValue = System.Web.HttpRuntime.Cache.Get(Name) != null ? (List<ReportDefinition>)System.Web.HttpRuntime.Cache.Get(Name) : null;
            try
            {
                if (returnValue == null)
                {
                    returnValue = new List<ReportDefinition>();
                    string jsonString = GetFeed(profileId);
                    if (!string.IsNullOrEmpty(jsonString))
                    {
                        // If the response is an array, each element is one definition. Each needs
                        // "ID" (upper case) and "name" tokens, because ToString is called on
                        // SelectToken's result without a check; "category" is optional and becomes
                        // an empty string when absent.
                        returnValue = (from reportDataItem in JObject.Parse(jsonString).SelectToken("reportdefinition").Children()
                                       select new ReportDefinition()
                                      {
                                          Id = reportDataItem.SelectToken("ID").ToString(),
                                          Name = reportDataItem.SelectToken("name").ToString(),
                                          Category = (reportDataItem.SelectToken("category") != null) ? reportDataItem.SelectToken("category").ToString() : string.Empty
                                      }).ToList().ConvertAll(rpt => rpt);
                        // Same descending culture-sensitive sort as the XML requestor: "Pages",
                        // "Events", "" stay in that order.
                        returnValue.Sort(delegate(ReportDefinition r1, ReportDefinition r2)
                        {
                            if (r1.Category == null || r2.Category == null)
                            {
                                return 0;
                            }
                            return r2.Category.CompareTo(r1.Category);
                        });
                    }

                    // An interval of 0 or less means the list is never cached; 3600 caches it for
                    // one hour; 172800 is cut down to 86400. Empty lists are never cached.
                    int cacheTime = provider.GetCacheInterval();
                    if (returnValue.Count > 0 && cacheTime > 0)
                    {
                        if (cacheTime > 86400)
                        {
                            cacheTime = 86400;
                        }
                        // Absolute expiry measured from the current UTC time with no sliding
                        // window, so reads do not extend the entry.
                        System.Web.HttpRuntime.Cache.Insert(Name, returnValue, null,
                                                            DateTime.UtcNow.AddSeconds(cacheTime),
                                                            System.Web.Caching.Cache.NoSlidingExpiration);
                    }
                }
            }
            catch (Exception ex)
            {
                // Callers get a plain Exception with the same message, not the original exception
                // type.
                EkException.LogException(ex.Message);
                throw new Exception(ex.Message);
            }
            return returnValue;
        }

        private string GetFeed(string profileId)
        {
            string response = string.Empty;
            string returnValue = string.Empty;

            try
            {
                // Unlike the XML requestor, UserAccount is required here. Any empty value yields
                // null, which RequestReportDefinition treats as no data, returning an empty list.
                if (string.IsNullOrEmpty(Username) || string.IsNullOrEmpty(Password) || string.IsNullOrEmpty(UserAccount) || string.IsNullOrEmpty(profileId))
                {
                    return null;
                }

                StringBuilder endpoint = new StringBuilder(_tokenRequestor.Endpoint + "profiles/");
                endpoint.Append(profileId);

                // Endpoint must end with a separator: "E/" and profile "42" give
                // "E/profiles/42/reports/?format=json".
                endpoint.Append("/reports/?format=json");

                var webReq = (HttpWebRequest)WebRequest.Create(endpoint.ToString());
                // This is intentional: the server needs UserAccount\Username for authorizing.
                webReq.Credentials = new NetworkCredential(_tokenRequestor.UserAccount + @"\" + _tokenRequestor.Username, _tokenRequestor.Password);

                webReq.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
                webReq.Method = "Get";
                webReq.AllowAutoRedirect = true;

                using (WebResponse webResponse = webReq.GetResponse())
                {
                    using (var stream = webResponse.GetResponseStream())
                    {
                        using (StreamReader reader = new StreamReader(stream, Encoding.UTF8))
                        {
                            response = reader.ReadToEnd();
                        }
                    }
                }

                if (!string.IsNullOrEmpty(response))
                {
                    // JObject.Parse accepts the single-quoted key, so a response "[{...}]" becomes
                    // "{'reportdefinition':[{...}]}". An empty response leaves returnValue as an
                    // empty string.
                    returnValue = "{\'reportdefinition\':" + response + "}";
                }
            }
            catch (Exception e)
            {
                // Web errors land here too, so a failed request reaches the caller as an
                // exception, logged once here and again in RequestReportDefinition.
                EkException.LogException(e.Message);
                throw new Exception(e.Message);
            }
            return returnValue;
        }
    }
}
