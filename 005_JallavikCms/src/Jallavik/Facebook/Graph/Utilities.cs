/*
 * Reads the Facebook token and user id from request cookies, and performs blocking HTTP GET
 * requests whose JSON body is deserialized into a type the caller chooses. Both cookie properties
 * fall back to a default, an empty string or 0, when there is no current request or no cookie.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Web;

namespace Jallavik.Facebook.Graph
{
    public class Utilities
    {
        public static string AccessToken
        {
            get
            {
                string ret = "";
                // Returns an empty string outside a web request or when there is no fbToken
                // cookie.
                if (HttpContext.Current != null && HttpContext.Current.Request.Cookies.AllKeys.Contains("fbToken"))
                {
                    ret = HttpContext.Current.Request.Cookies["fbToken"].Value.ToString();
                }
                return ret;
            }
        }

        public static long CurrentUserId
        {
            get
            {
                long ret = 0;
                if (HttpContext.Current != null && HttpContext.Current.Request.Cookies.AllKeys.Contains("fbUid"))
                {
                    // TryParse leaves ret at 0 when the value is not a valid long, so "abc" yields
                    // 0, just as a missing cookie does.
                    long.TryParse(HttpContext.Current.Request.Cookies["fbUid"].Value, out ret);
                }
                return ret;
            }
        }

        /// <summary>
        /// Performs an HTTP request using the passed URL, and returns the response as a string.
        /// </summary>
        public static string MakeRestRequest(string url)
        {
            HttpWebRequest httpRequest = (HttpWebRequest)WebRequest.Create(url);
            string jsonString = "";
            // GetResponse throws a WebException for error status codes, so that error propagates
            // through GetJsonData to the caller.
            using (HttpWebResponse httpResponse = (HttpWebResponse)httpRequest.GetResponse())
            {
                var stream = new StreamReader(httpResponse.GetResponseStream());
                jsonString = stream.ReadToEnd();
                httpResponse.Close();
                stream.Close();
            }
            return jsonString;
        }

        public static T GetJsonData<T>(string url)
        {
            string jsonString = MakeRestRequest(url);
            System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            // JSON keys without a matching property are ignored. Properties missing from the JSON
            // keep their default values.
            return serializer.Deserialize<T>(jsonString);
        }
    }
}
