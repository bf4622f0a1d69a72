/*
 * Holds OAuth client credentials and an account id per instance, and fetches access tokens through
 * the client-credentials grant. GetAccessToken runs AccessTokenAsync on a pool thread and blocks
 * until it finishes. A failed status comes back as a TokenModel with error set instead of as an
 * exception. GetContent turns any object into a UTF-8 JSON request body.
 */
namespace Jallavik.Cms.Connector.Brightcove
{
    #region using

    using System;
    using System.Collections.Generic;
    using System.Net;
    using System.Net.Http;
    using System.Net.Http.Headers;
    using System.Text;
    using System.Threading.Tasks;

    using Jallavik.Cms.Connector.Brightcove;

    using Newtonsoft.Json;

    #endregion

    public class BaseRepository
    {
        #region Constants

        /// <summary>
        /// Static, so a single lock object is shared by every instance and subclass.
        /// </summary>
        protected static readonly object syncRoot = new object();

        /// <summary>
        /// Base address for token requests. The trailing slash makes the relative token path append
        /// to it instead of replacing its last segment.
        /// </summary>
        private const string AuthenticationPath = "https://oauth.brightcove.com/";

        #endregion

        #region Properties

        /// <summary>
        /// Per instance, like the credentials below.
        /// </summary>
        protected DateTime AccessTokenExpiredAt { get; set; }

        /// <summary>
        /// Per instance, so each repository keeps the credentials it was created with.
        /// </summary>
        protected string ClientId { get; set; }

        /// <summary>
        /// Sent twice on each token request: inside the Basic header and as a form field.
        /// </summary>
        protected string ClientSecret { get; set; }

        protected string AccountId { get; set; }

        #endregion

        #region Constructor

        /// <summary>
        /// Stores the values as given, with no null or empty checks.
        /// </summary>
        public BaseRepository(string clientId, string clientSecret, string accountId)
        {
            ClientId = clientId;

            ClientSecret = clientSecret;

            AccountId = accountId;
        }

        #endregion

        #region private members

        /// <summary>
        /// Posts the client-credentials grant and returns the parsed token. On a non-success status
        /// it returns a TokenModel whose only field is error, set to the status name, e.g.
        /// "Unauthorized" for 401. Network failures are thrown, not returned.
        /// </summary>
        private async Task<TokenModel> AccessTokenAsync()
        {
            // A new client for each call, disposed when the block ends.
            using(var client = new HttpClient())
            {
                client.BaseAddress = new Uri(AuthenticationPath);

                client.DefaultRequestHeaders.Clear();

                client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/x-www-form-urlencoded"));

                // Basic credentials are the base64 of UTF-8 "id:secret"; for example, id "a" and
                // secret "b" give "YTpi".
                var credentials = Convert.ToBase64String(Encoding.UTF8.GetBytes($"{ClientId}:{ClientSecret}"));

                client.DefaultRequestHeaders.Add("Authorization", $"Basic {credentials}");

                // The form body repeats the credentials next to grant_type=client_credentials.
                var pairs = new List<KeyValuePair<string, string>>
                                                  {
                                                      new KeyValuePair<string, string>(
                                                          "grant_type", "client_credentials"),
                                                      new KeyValuePair<string, string>(
                                                          "client_id",
                                                          ClientId),
                                                      new KeyValuePair<string, string>(
                                                          "client_secret",
                                                          ClientSecret)
                                                  };

                var formUrlEncodedContent = new FormUrlEncodedContent(pairs);

                // Resolved against the base address to reach the v4 token endpoint.
                var resultAsString = await
                                         client.PostAsync(
                                             $"v4/access_token", formUrlEncodedContent);

                if(resultAsString.IsSuccessStatusCode)
                {
                    // Deserializes the JSON body into TokenModel, including the dotted .issued and
                    // .expires keys.
                    var result = await resultAsString.Content.ReadAsAsync<TokenModel>();

                    return result;
                }

                // access_token stays null here, so callers must check error before using the
                // token.
                return new TokenModel { error = resultAsString.StatusCode.ToString() };
            }
        }

        #endregion

        /// <summary>
        /// Uses Newtonsoft defaults, so null properties are written as JSON null. The content type
        /// is application/json with charset utf-8.
        /// </summary>
        public StringContent GetContent<T>(T content)
        {
            var body = JsonConvert.SerializeObject(content);

            return new StringContent(body, Encoding.UTF8, "application/json");
        }

        /// <summary>
        /// Because the async work starts on a pool thread, its awaits do not resume on the blocked
        /// caller's synchronization context. Any exception arrives wrapped in an
        /// AggregateException.
        /// </summary>
        public TokenModel GetAccessToken()
        {
            var task = Task.Run(async () => { return await AccessTokenAsync(); });

            return task.Result;
        }
    }
}
