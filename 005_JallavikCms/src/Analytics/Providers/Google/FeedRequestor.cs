/*
 * Fetches an analytics account's segment list over HTTP and turns the XML feed into SegmentData
 * objects. Credentials, endpoint, API key and version live on an owned TokenRequestor. The
 * constructors and the Email, Password and ApiKey properties write through to it. RequestSegments
 * first looks in the application cache under Name. Only on a miss does it call GetFeed, parse the
 * segment elements and store the result. GetFeed needs Email, Password and ApiKey set, and it asks
 * the TokenRequestor for an auth token on each request.
 */
using System;
using System.IO;
using System.Text;
using System.Xml.Linq;
using System.ComponentModel.Composition;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Common.Cache;
using Interfaces = Jallavik.Cms.Interfaces;
using Microsoft.VisualBasic;


namespace Jallavik.Cms.Analytics.Providers.Google
{
    public class FeedRequestor
    {
        public string Name { get; set; }
        /// <summary>
        /// Created by the parameterless constructor, which every other constructor chains to, so it
        /// is set before any credential is assigned.
        /// </summary>
        private readonly TokenRequestor _tokenRequestor;

        public FeedRequestor()
        {
            this._tokenRequestor = new TokenRequestor();
        }

        public FeedRequestor(string email, string password, string endpoint)
            : this()
        {
            this._tokenRequestor.Username = email;
            this._tokenRequestor.Password = password;
            this._tokenRequestor.Endpoint = endpoint;
        }

        public FeedRequestor(
            string email,
            string password,
            string endpoint,
            int profileId)
            : this()
        {
            _tokenRequestor.Username = email;
            _tokenRequestor.Password = password;
            _tokenRequestor.Endpoint = endpoint;
        }

        public FeedRequestor(
            string email,
            string password,
            string endpoint,
            int profileId,
            decimal version)
            : this()
        {
            _tokenRequestor.Username = email;
            _tokenRequestor.Password = password;
            _tokenRequestor.Endpoint = endpoint;
            _tokenRequestor.Version = version;
        }

        public FeedRequestor(
            string email,
            string password,
            string endpoint,
            int profileId,
            decimal version,
            string apikey)
            : this()
        {
            _tokenRequestor.Username = email;
            _tokenRequestor.Password = password;
            _tokenRequestor.Endpoint = endpoint;
            _tokenRequestor.Version = version;
            _tokenRequestor.ApiKey = apikey;
        }

        #region Properties
        public string Email
        {
            get { return _tokenRequestor.Username; }
            set { _tokenRequestor.Username = value; }
        }

        public string Password
        {
            get { return _tokenRequestor.Password; }
            set { _tokenRequestor.Password = value; }
        }

        public string ApiKey
        {
            get { return _tokenRequestor.ApiKey; }
            set { _tokenRequestor.ApiKey = value; }
        }

        #endregion

        /// <summary>
        /// Name is the cache key, so instances sharing a Name share one cached list whatever
        /// profileId is passed.
        /// </summary>
        public List<SegmentData> RequestSegments(int profileId)
        {
            List<SegmentData> segments = ApplicationCache.Get<List<SegmentData>>(Name);
            if (segments == null)
            {
                segments = new List<SegmentData>();
                var feed = GetFeed(profileId);
                if (feed != null && feed.Root != null)
                {
                    // Segment elements are matched in the namespace that the root binds to the dxp
                    // prefix, not in the default namespace.
                    var ns = feed.Root.GetNamespaceOfPrefix("dxp"); // googleanalytics metric ns
                    var rootNsUrl = feed.Root.GetDefaultNamespace();
                    // Each id loses its gaid:: prefix. For example, gaid::-3 becomes -3, which is
                    // numeric and at most -1, so it is a Product; gaid::abc or gaid::5 becomes a
                    // ProfileSegment. The && keeps Convert.ToInt64 from running on non-numeric
                    // ids. A segment element lacking an id or name attribute throws
                    // NullReferenceException.
                    segments = feed.Root
                        .Descendants(ns + "segment")
                        .Select(r => new SegmentData()
                        {
                            Id = r.Attribute("id").Value.Replace("gaid::", ""),
                            Name = r.Attribute("name").Value,
                            SegmentType = (Information.IsNumeric(r.Attribute("id").Value.Replace("gaid::", "")) &&
                                          Convert.ToInt64(r.Attribute("id").Value.Replace("gaid::", "")) <= -1)
                                ? SegmentType.Product
                                : SegmentType.ProfileSegment
                        }).ToList()
                        .ConvertAll<SegmentData>(seg => seg);
                }
                // The list is cached even when the feed was null and the list is empty, so that
                // empty result is served from cache until the entry inserted with expiry 600
                // lapses.
                ApplicationCache.Insert(Name, segments, 600d);
            }
            return segments;
        }

        /// <summary>
        /// Returns the parsed segments feed, or null when the response body is empty.
        /// </summary>
        private XDocument GetFeed(int profileId)
        {
            // A missing value fails here, before any token is requested or network call is made.
            if (string.IsNullOrEmpty(this.Email) || string.IsNullOrEmpty(this.Password) || string.IsNullOrEmpty(this.ApiKey))
            {
                throw new ArgumentNullException("Username, Password, ApiKey", "Username and/or password and/or Api Key not set. Please update the AnalyticsDataProvider section on your web.config.");
            }

            // create segment url
            StringBuilder accountUrl = new StringBuilder(_tokenRequestor.Endpoint + "management/segments");
            // Only the first 100 segments starting at index 1 are requested, so any beyond that
            // are not fetched.
            accountUrl.Append("?start-index=1");
            accountUrl.Append("&v=2");
            accountUrl.Append("&max-results=100");
            accountUrl.Append("&key=");
            accountUrl.Append(_tokenRequestor.ApiKey);


            XDocument xmlDoc = null;
            string response = "";
            var request = (HttpWebRequest)WebRequest.Create(accountUrl.ToString());
            // A token is obtained from the TokenRequestor on every fetch; this class holds none
            // itself.
            request.Headers.Add("Authorization: GoogleLogin auth=" + this._tokenRequestor.GetAuthToken());
            // HttpWebRequest throws WebException for error status codes, so failures reach the
            // caller as exceptions rather than as a null document.
            var webResponse = (HttpWebResponse)request.GetResponse();
            using (Stream stream = webResponse.GetResponseStream())
            {
                using (StreamReader streamReader = new StreamReader(stream, Encoding.UTF8))
                {
                    response = streamReader.ReadToEnd();
                }
            }
            webResponse.Close();
            // An empty body gives null, which RequestSegments treats as no segments.
            if (!string.IsNullOrEmpty(response))
            {
                xmlDoc = XDocument.Parse(response);
            }

            return xmlDoc;
        }
    }
}
