/*
 * Covers the notice a site's content web service gets after a sync. One test stands up an
 * HttpListener on a free loopback port and lets the generated SOAP client call it. The listener
 * answers with an empty response envelope and hands back the SOAPAction header and body, which are
 * then checked for the version and the provider type. The other test checks that a notice is
 * refused when the local and remote site are the same.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Text;
using System.Threading.Tasks;
using Jallavik.DbSync.Core.Enum;
using Jallavik.DbSync.Framework.ContentWebService;
using Jallavik.Sync.Entities;
using Xunit;

namespace Jallavik.DbSync.Framework.Tests
{
    /// <summary>After a sync, the content web service of a site is told which changes to pick up.</summary>
    public class NotifySubscriptionTests
    {
        [Fact]
        public void ContentServiceProxySendsTheVersionAndProviderType()
        {
            // Port 0 yields a free port, read back and released again for the HttpListener to use.
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            string site = "http://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            HttpListener listener = new HttpListener();
            // HttpListener prefixes must end in a slash; the client's address, the site plus
            // ServiceUrl, has to fall under this prefix or the request is not received.
            listener.Prefixes.Add(site + "/workarea/webservices/webserviceapi/content/");
            listener.Start();
            try
            {
                // The wait for a request starts before the client calls, so its one request is
                // caught; the continuation returns the SOAPAction header followed by the body.
                Task<string> received = listener.GetContextAsync().ContinueWith(t =>
                {
                    HttpListenerContext context = t.Result;
                    string request = context.Request.Headers["SOAPAction"] + new StreamReader(context.Request.InputStream).ReadToEnd();
                    // An empty response in the service's namespace, so the client call completes
                    // without a fault.
                    byte[] reply = Encoding.UTF8.GetBytes("<s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body><NotifySubscriptionForSynchronizedContentByTypeResponse xmlns=\"http://tempuri.org/\" /></s:Body></s:Envelope>");
                    context.Response.ContentType = "text/xml; charset=utf-8";
                    context.Response.OutputStream.Write(reply, 0, reply.Length);
                    context.Response.Close();
                    return request;
                });
                ContentSoapClient client = new ContentSoapClient("ContentSoap", new EndpointAddress(site + NotifySubscription.ServiceUrl));
                client.NotifySubscriptionForSynchronizedContentByType(null, null, 77, (int)SyncScopeProvider.ContentSync);
                client.Close();

                // Blocks until the listener's continuation has run and replied.
                string sent = received.Result;
                Assert.Contains("http://tempuri.org/NotifySubscriptionForSynchronizedContentByType", sent);
                Assert.Contains(">77</startVersion>", sent);
                Assert.Contains(">" + (int)SyncScopeProvider.ContentSync + "</syncType>", sent);
            }
            finally
            {
                listener.Close();
            }
        }

        [Fact]
        public void SameLocalAndRemoteSiteIsRefused()
        {
            // The two addresses differ only in letter case and a trailing slash, and are still
            // treated as the same site.
            Assert.Throws<InvalidCmsConfigurationException>(() =>
                NotifySubscription.Notify("http://cms.example/", "http://CMS.example", SyncScopeProvider.ContentSync, Direction.Pull, 1, 2));
        }
    }
}
