/*
 * Talks to the Brightcove CMS REST API for one account through a shared HttpClient whose base
 * address includes the account id. Each verb helper first calls RefreshAccessToken, so a bearer
 * header is in place before the request goes out. A success response is deserialized into the
 * requested type, while any failure status returns default instead of throwing. Token expiry and
 * the lock object come from BaseRepository.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;

using Newtonsoft.Json.Linq;

namespace Jallavik.Cms.Connector.Brightcove
{
    public class CmsRepository : BaseRepository
    {
        private HttpClient client;
        public virtual string BaseUrl
        {
            get
            {
                return "https://cms.api.brightcove.com/v1/accounts/{0}/";
            }
        }
        public CmsRepository(string clientId, string clientSecret, string accountId) : base(clientId, clientSecret, accountId)
        {
            if (client == null)
            {
                lock (syncRoot)
                {
                    if (client == null)
                    {
                        client = new HttpClient();
                        // Relative request paths resolve against this, e.g. account "123" gives
                        // ".../accounts/123/".
                        client.BaseAddress = new Uri(string.Format(BaseUrl, accountId));
                        client.DefaultRequestHeaders.Accept.Clear();
                        client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
                    }
                }
            }
        }

        protected async Task<T> GET<T>(string path)
        {
            RefreshAccessToken();

            HttpResponseMessage response = await client.GetAsync(path);
            // A failed status yields default(T), which is null for reference types, so callers
            // must check for it.
            return response.IsSuccessStatusCode ? ((await response.Content.ReadAsAsync<T>())) : default(T);
        }
        protected async Task<T1> POST<T1, T2>(string path, T2 content)
        {
            RefreshAccessToken();

            HttpResponseMessage response = await client.PostAsync(path, GetContent<T2>(content));
            return response.IsSuccessStatusCode ? ((await response.Content.ReadAsAsync<T1>())) : default(T1);
        }
        protected async Task<T1> PATCH<T1, T2>(string path, T2 content)
        {
            RefreshAccessToken();

            // The body is serialized as JSON and sent through SendAsync with a custom PATCH
            // method.
            ObjectContent<T2> c = new ObjectContent<T2>(content, new System.Net.Http.Formatting.JsonMediaTypeFormatter());
            var request = new HttpRequestMessage(new HttpMethod("PATCH"), path) { Content = c };
            HttpResponseMessage response = await client.SendAsync(request);
            return response.IsSuccessStatusCode ? ((await response.Content.ReadAsAsync<T1>())) : default(T1);
        }
        protected async Task<bool> DELETE(string path)
        {
            RefreshAccessToken();

            HttpResponseMessage response = await client.DeleteAsync(path);
            return response.IsSuccessStatusCode;
        }
        public void RefreshAccessToken()
        {
            if (AccessTokenExpiredAt <= DateTime.UtcNow)
            {
                // Taking the time before the token call makes the expiry count from request start,
                // e.g. expires_in 300 gives now plus 300 seconds.
                var now = DateTime.UtcNow;
                var token = GetAccessToken();
                // If no token comes back, the expiry is left unchanged, so the next request tries
                // again.
                if (!string.IsNullOrEmpty(token.access_token))
                {
                    AccessTokenExpiredAt = now.AddSeconds(token.expires_in.Value);
                    // Clearing first keeps only one Authorization value on the client.
                    client.DefaultRequestHeaders.Clear();
                    client.DefaultRequestHeaders.Add("Authorization", "Bearer " + token.access_token);
                }
            }
        }
    }
}
