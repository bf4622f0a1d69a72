/*
 * Checks that an activity-comment proxy, used through its IActivityComment interface, can list
 * with a plain Criteria. The test binds an unsecured WSHttpBinding endpoint on a free loopback
 * port, points the client at it through ServicesPath and expects the first page of two comments.
 * ActivityCommentService runs as a single instance: it echoes adds and updates, returns null from
 * GetItem and pages a fixed list of three comments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Services.Activity;
using Xunit;

namespace Jallavik.Cms.Framework.Tests
{
    public class ServiceClientTests
    {
        /// <summary>
        /// A plain criteria given through the proxy's interface reaches the service, and the list
        /// comes back.
        /// </summary>
        [Fact]
        public void AProxyListsWithAPlainCriteria()
        {
            // Port 0 lets the system choose a free port, which is released again before the host
            // binds it.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            string services = "http://127.0.0.1:" + port + "/WorkArea/services/";
            var host = new ServiceHost(typeof(ActivityCommentService), new Uri(services));
            host.AddServiceEndpoint(typeof(IActivityComment), new WSHttpBinding(SecurityMode.None, false), "ActivityCommentService.svc");
            host.Open();
            try
            {
                // Typing the client as the interface makes the test call GetList through
                // IActivityComment.
                IActivityComment client = new ActivityCommentServiceClient("token") { RequestInformation = new EkRequestInformation { ContentLanguage = 1033, ServicesPath = services } };

                // PagingInfo(2) limits the page to two of the service's three comments.
                var criteria = new Criteria<ActivityCommentProperty> { PagingInfo = new PagingInfo(2) };
                Assert.Equal(new[] { "first", "second" }, client.GetList(criteria).Select(c => c.Comment));
            }
            finally
            {
                host.Close();
            }
        }
    }

    /// <summary>The activity comment service of another CMS server: pages its list.</summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    public class ActivityCommentService : IActivityComment
    {
        public EkRequestInformation RequestInformation { get; set; }

        public ActivityCommentData Add(ActivityCommentData activitycommentData) { return activitycommentData; }
        public ActivityCommentData Update(ActivityCommentData activitycommentData) { return activitycommentData; }
        public void Delete(long id) { }
        public ActivityCommentData GetItem(long id) { return null; }

        public List<ActivityCommentData> GetList(Criteria<ActivityCommentProperty> criteria)
        {
            // Shares the paging path with GetListRef.
            return GetListRef(ref criteria);
        }

        public List<ActivityCommentData> GetListRef(ref Criteria<ActivityCommentProperty> criteria)
        {
            // Sets the total to three and returns the first RecordsPerPage comments; the test
            // reads only the list.
            criteria.PagingInfo.TotalRecords = 3;
            return new[] { "first", "second", "third" }.Take(criteria.PagingInfo.RecordsPerPage).Select(c => new ActivityCommentData { Comment = c }).ToList();
        }
    }
}
