// Stand-in for the profile store's tracking client library (not served), with the members 013's
// ProfileStore tracking calls: a track request (event, page, user, device, session, scope, payload)
// posted as JSON to the tracking service whose address the appSettings name
// (ProfileStore.TrackingUrl, with ProfileStore.SubscriptionKey sent as a header). With no address
// set nothing is posted and the answer is null, which the caller takes as "not sent".
namespace EPiServer.Profiles.Core
{
    using System;
    using System.Configuration;
    using System.Net.Http;
    using System.Text;
    using System.Threading.Tasks;
    using System.Web;
    using Newtonsoft.Json;

    public class UserData
    {
        public string Name { get; set; }
        public string Email { get; set; }
    }

    public class TrackDataRequest<T>
    {
        public string EventType { get; set; }
        public DateTime? EventTime { get; set; }
        public string Value { get; set; }
        public string Scope { get; set; }
        public string DeviceId { get; set; }
        public string SessionId { get; set; }
        public string PageUri { get; set; }
        public string PageTitle { get; set; }
        public string RemoteAddress { get; set; }
        public UserData User { get; set; }
        public T Payload { get; set; }
    }

    public class ProfilesTrackingConfiguration
    {
        public ProfilesTrackingConfiguration()
        {
            TrackingUrl = ConfigurationManager.AppSettings["ProfileStore.TrackingUrl"];
            SubscriptionKey = ConfigurationManager.AppSettings["ProfileStore.SubscriptionKey"];
        }

        public string TrackingUrl { get; set; }
        public string SubscriptionKey { get; set; }
    }

    public interface IProfilesTrackingProvider
    {
        Task<HttpResponseMessage> PostTrackingData<T>(TrackDataRequest<T> data, HttpContextBase context);
    }

    public class ProfilesTrackingProvider : IProfilesTrackingProvider
    {
        private readonly ProfilesTrackingConfiguration _configuration;
        private readonly HttpClient _client;

        public ProfilesTrackingProvider(ProfilesTrackingConfiguration configuration, HttpClient client)
        {
            _configuration = configuration;
            _client = client;
        }

        public Task<HttpResponseMessage> PostTrackingData<T>(TrackDataRequest<T> data, HttpContextBase context)
        {
            if (data == null || string.IsNullOrWhiteSpace(_configuration.TrackingUrl))
            {
                return Task.FromResult<HttpResponseMessage>(null);
            }
            if (string.IsNullOrEmpty(data.RemoteAddress) && context != null && context.Request != null)
            {
                data.RemoteAddress = context.Request.UserHostAddress;
            }
            HttpRequestMessage request = new HttpRequestMessage(HttpMethod.Post, _configuration.TrackingUrl);
            request.Content = new StringContent(JsonConvert.SerializeObject(data), Encoding.UTF8, "application/json");
            if (!string.IsNullOrEmpty(_configuration.SubscriptionKey))
            {
                request.Headers.Add("Authorization", "ApiKey " + _configuration.SubscriptionKey);
            }
            return _client.SendAsync(request);
        }
    }
}
