/*
 * Fetches a profile's list of report definitions as XML over HTTP with network credentials, and
 * caches the parsed list in the application cache under Name for one day. The credential
 * properties all forward to one TokenRequestor, so whichever constructor or setter ran last
 * decides the user, password, account and base endpoint. RequestReportDefinition checks the cache
 * first and only on a miss calls GetFeed, which builds the URL, downloads the text and parses it.
 * Empty results are not cached, so a failed or credential-less call is tried again on the next
 * request.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;
using Jallavik.Cms.Analytics.Provider;
using Jallavik.Cms.Common.Cache;

namespace Jallavik.Cms.Analytics.Providers.WebTrends
{
    public class FeedRequestor
    {
        /// <summary>
        /// Holds the user name, password, account and endpoint; this class only reads and writes
        /// its properties.
        /// </summary>
        private readonly TokenRequestor _tokenRequestor;

        /// <summary>
        /// Cache key for the definition list; profileId is not part of it, so two calls with the
        /// same Name share one cached list even for different profiles.
        /// </summary>
        public string Name { get; set; }

        public FeedRequestor()
        {
            _tokenRequestor = new TokenRequestor();
        }

        public FeedRequestor(string email, string password, string endpoint) : this()
        {
            _tokenRequestor.Username = email;
            _tokenRequestor.Password = password;
            _tokenRequestor.Endpoint = endpoint;
        }

        public FeedRequestor(string email, string password, string endpoint, string useraccount) : this()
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
            // A hit is returned whatever profileId is passed.
            var cachedValue = ApplicationCache.Get<List<ReportDefinition>>(Name);
            if (cachedValue == null)
            {
                List<ReportDefinition> returnValue = new List<ReportDefinition>();
                var xDoc = GetFeed(profileId);
                if (xDoc != null && xDoc.Root != null)
                {
                    // Each reportdefinition element at any depth becomes one entry; id and name
                    // children are read without a null check, so every element must have them,
                    // while a missing category becomes an empty string.
                    returnValue =
                        (xDoc.Descendants("reportdefinition").Select(r => new ReportDefinition()
                                                                              {
                                                                                  Id = r.Element("id").Value, 
                                                                                  Name = r.Element("name").Value,
                                                                                  Category = (r.Element("category") != null) ? r.Element("category").Value : string.Empty
                                                                              })
                        ).ToList().ConvertAll(rpt => rpt);
                    // Sorts by Category in descending culture-sensitive order: categories "Pages",
                    // "Events" and "" come out as "Pages", "Events", "". Entries with equal
                    // categories have no guaranteed order, since List.Sort is not stable.
                    returnValue.Sort(delegate(ReportDefinition r1, ReportDefinition r2)
                                     {
                                         if (r1.Category == null || r2.Category == null)
                                         {
                                             return 0;
                                         }
                                         return r2.Category.CompareTo(r1.Category);
                                     });
                }
                // 60*60*24 is 86400 seconds, one day. Only non-empty lists are stored, so when
                // GetFeed returns null or nothing matches, the empty list goes back to the caller
                // and the feed is requested again next time.
                if (returnValue.Count > 0)
                {
                    ApplicationCache.Insert(Name, returnValue, 60*60*24);
                }
                return returnValue;
            }
            return cachedValue;
        }

        /// <summary>
        /// Returns null when the user name, password or profile id is empty, or when the request
        /// fails; otherwise it returns the parsed response.
        /// </summary>
        private XDocument GetFeed(string profileId)
        {
            if (string.IsNullOrEmpty(Username) || string.IsNullOrEmpty(Password))
            {
                return null;
            }
            if (string.IsNullOrEmpty(profileId))
            {
                return null;
            }
            // No separator is added, so Endpoint must end with one: Endpoint "E/" and profile "42"
            // give "E/profiles/42/reports/?format=xml2".
            StringBuilder endpoint = new StringBuilder(_tokenRequestor.Endpoint + "profiles/");
            endpoint.Append(profileId);
            endpoint.Append("/reports/?format=xml2");

            var webReq = (HttpWebRequest)WebRequest.Create(endpoint.ToString());
            string username = _tokenRequestor.Username;
            // With UserAccount "acct" and user "me", the credential name becomes "acct\me";
            // without an account the plain user name is sent.
            if (!string.IsNullOrEmpty(_tokenRequestor.UserAccount))
            {
                username = _tokenRequestor.UserAccount + @"\" + username;
            }
            webReq.Credentials = new NetworkCredential(username, _tokenRequestor.Password);
            webReq.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
            webReq.Method = "Get";
            webReq.AllowAutoRedirect = true;
            XDocument returnValue = null;
            string response = string.Empty;
            try
            {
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
            }
            catch (WebException ex)
            {
                string message = ex.Message;
                // When the server sent an error body, that text is logged in place of the
                // exception message. Nothing is rethrown, so response stays empty and the method
                // returns null.
                if (ex.Response != null)
                {
                    message = new StreamReader(ex.Response.GetResponseStream()).ReadToEnd();
                }
                EkException.LogException(message);
            }
            // Parsing sits outside the try block, so a response that is not XML throws to the
            // caller.
            if (!string.IsNullOrEmpty(response))
            {
                returnValue = XDocument.Parse(response);
            }
            return returnValue;
        }
    }
}
