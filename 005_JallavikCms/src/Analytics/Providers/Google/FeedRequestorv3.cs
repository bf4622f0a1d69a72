/*
 * Fetches an analytics account's segment list from a JSON management endpoint and maps each item
 * to SegmentData. Credentials, endpoint, API key and version are held by an owned TokenRequestor.
 * The constructors and the Email, Password and ApiKey properties write through to it.
 * RequestSegments checks the application cache under Name and, on a miss, calls GetFeed and parses
 * the items array. GetFeed needs Email, Password and ApiKey set and requests an auth token for
 * each call.
 */
using System;
using System.IO;
using System.Text;
using System.ComponentModel.Composition;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Common.Cache;
using Interfaces = Jallavik.Cms.Interfaces;
using Microsoft.VisualBasic;
using Newtonsoft.Json.Linq;


namespace Jallavik.Cms.Analytics.Providers.Google
{
    public class FeedRequestorv3
    {

        public string Name { get; set; }
        /// <summary>
        /// Created by the parameterless constructor, which every other constructor chains to, so it
        /// is never null after construction.
        /// </summary>
        private readonly TokenRequestor _tokenRequestor;

        public FeedRequestorv3()
        {
            this._tokenRequestor = new TokenRequestor();
        }

        public FeedRequestorv3(string email, string password, string endpoint)
            : this()
        {
            this._tokenRequestor.Username = email;
            this._tokenRequestor.Password = password;
            this._tokenRequestor.Endpoint = endpoint;
        }

        public FeedRequestorv3(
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

        public FeedRequestorv3(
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

        public FeedRequestorv3(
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
        /// A list already cached under Name is returned as is. On a miss, the freshly parsed list
        /// is returned without being inserted into the cache, so every miss repeats the HTTP
        /// request.
        /// </summary>
        public List<SegmentData> RequestSegments(int profileId)
        {
            List<SegmentData> segments = ApplicationCache.Get<List<SegmentData>>(Name);
            if (segments == null)
            {
                segments = new List<SegmentData>();

                // The body must be a JSON object with an items array, and an empty body makes
                // JObject.Parse throw. Ids are used unchanged: "-3" is numeric and at most -1, so
                // it becomes Product, while "abc" or "5" becomes ProfileSegment. The && stops
                // Convert.ToInt64 from running on non-numeric ids.
                segments = JObject.Parse(GetFeed(profileId))["items"].Children()
                .Select(r => new SegmentData()
                    {
                        Id = (string)r["id"],
                        Name = (string)r["name"],
                        SegmentType = (Information.IsNumeric((string)r["id"]) &&
                                        Convert.ToInt64((string)r["id"]) <= -1)
                            ? SegmentType.Product
                            : SegmentType.ProfileSegment
                    })
                .ToList()
                .ConvertAll<SegmentData>(seg => seg);
            }
            return segments;
        }





        /// <summary>
        /// Returns the raw response text, possibly empty, for RequestSegments to parse. Every
        /// "data/" in the endpoint is removed before "management/segments" is appended, so an
        /// endpoint ending in v3/data/ yields v3/management/segments.
        /// </summary>
        private string GetFeed(int profileId)
        {
            // A missing value fails before any token request or network call.
            if (string.IsNullOrEmpty(this.Email) || string.IsNullOrEmpty(this.Password) || string.IsNullOrEmpty(this.ApiKey))
            {
                throw new ArgumentNullException("Username, Password, ApiKey", "Username and/or password and/or Api Key not set. Please update the AnalyticsDataProvider section on your web.config.");
            }

            // create segment url
            StringBuilder accountUrl = new StringBuilder(_tokenRequestor.Endpoint.Replace("data/","") + "management/segments");
            // Only the first 100 segments from index 1 are requested.
            accountUrl.Append("?start-index=1");
            accountUrl.Append("&v=2");
            accountUrl.Append("&max-results=100");
            accountUrl.Append("&key=");
            accountUrl.Append(_tokenRequestor.ApiKey);


            string response = "";
            var request = (HttpWebRequest)WebRequest.Create(accountUrl.ToString());
            // A token is obtained from the TokenRequestor on every fetch.
            request.Headers.Add("Authorization: GoogleLogin auth=" + this._tokenRequestor.GetAuthToken());
            // Error status codes throw WebException, so the caller sees an exception rather than
            // an empty string.
            var webResponse = (HttpWebResponse)request.GetResponse();
            using (Stream stream = webResponse.GetResponseStream())
            {
                using (StreamReader streamReader = new StreamReader(stream, Encoding.UTF8))
                {
                    response = streamReader.ReadToEnd();
                }
            }
            webResponse.Close();

            return response;
        }

    }
}
