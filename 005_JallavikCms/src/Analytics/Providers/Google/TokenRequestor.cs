namespace Jallavik.Cms.Analytics.Providers.Google
{
    using System;
    using System.IO;
    using System.Net;
    using System.Text;
    using System.Web;

    /// <summary>
    /// Holds the Google account credentials, the data endpoint, the API version and key of the
    /// report and feed requestors, and signs the account in (Google's ClientLogin) for the
    /// "GoogleLogin auth=" header they send.
    /// </summary>
    public class TokenRequestor
    {
        private const string _LOGINURL = "https://www.google.com/accounts/ClientLogin";

        private string _authToken = null;

        public TokenRequestor()
        {
            Username = string.Empty;
            Password = string.Empty;
            Endpoint = string.Empty;
            ApiKey = string.Empty;
        }

        public string Username { get; set; }

        public string Password { get; set; }

        public string Endpoint { get; set; }

        public string ApiKey { get; set; }

        public decimal Version { get; set; }

        /// <summary>
        /// Signs in once per instance and returns the Auth value of the sign-in answer.
        /// </summary>
        public string GetAuthToken()
        {
            if (_authToken == null)
            {
                string body = "accountType=GOOGLE&service=analytics&source=Jallavik-Cms"
                    + "&Email=" + HttpUtility.UrlEncode(Username)
                    + "&Passwd=" + HttpUtility.UrlEncode(Password);
                byte[] data = Encoding.UTF8.GetBytes(body);
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(_LOGINURL);
                request.Method = "POST";
                request.ContentType = "application/x-www-form-urlencoded";
                request.ContentLength = data.Length;
                using (Stream stream = request.GetRequestStream())
                {
                    stream.Write(data, 0, data.Length);
                }
                using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
                {
                    _authToken = ParseAuthToken(reader.ReadToEnd());
                }
            }
            return _authToken;
        }

        /// <summary>
        /// The sign-in answer holds one name=value pair a line (SID, LSID, Auth).
        /// </summary>
        internal static string ParseAuthToken(string response)
        {
            foreach (string line in (response ?? string.Empty).Split('\n'))
            {
                if (line.StartsWith("Auth=", StringComparison.Ordinal))
                {
                    return line.Substring(5).Trim();
                }
            }
            return string.Empty;
        }
    }
}
