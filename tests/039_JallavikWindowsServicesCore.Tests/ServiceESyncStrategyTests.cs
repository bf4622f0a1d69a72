using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Jallavik.Cms;
using Jallavik.Cms.CoreService;
using Jallavik.Cms.Extensibility;
using Xunit;

namespace Jallavik.WindowsServices.Core.Tests
{
    /// <summary>019's eSync strategy list in a domain configured as the service is (its App.config, beside it in this bin).</summary>
    public class ServiceESyncStrategies : MarshalByRefObject
    {
        /// <summary>
        /// The list's types; each strategy is told that a download this server started has
        /// completed. A failure comes back as its text: Unity's exceptions do not cross domains.
        /// </summary>
        public string[] RunCompleteFromLocal()
        {
            try
            {
                var strategies = ObjectFactory.GetStrategyList<ESyncNotificationStrategy>("ESyncNotification");
                var profile = new SyncProfile();
                profile.SyncConfig.Direction = Jallavik.Cms.CoreService.SyncDirection.Download;
                foreach (ESyncNotificationStrategy strategy in strategies)
                {
                    strategy.OnAfterESyncRunCompleteFromLocal(new SyncSpecificDetails(), profile);
                }
                return strategies.Select(s => s.GetType().FullName).ToArray();
            }
            catch (Exception e)
            {
                throw new InvalidOperationException(e.ToString());
            }
        }
    }

    public class ServiceESyncStrategyTests
    {
        private static readonly string EventLogFolder = Path.Combine(Path.GetTempPath(), "p039-eventlog-" + Guid.NewGuid().ToString("N"));

        static ServiceESyncStrategyTests()
        {
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + EventLogFolder);
        }

        /// <summary>
        /// The service's list holds the built-in search strategy and 051's plug-in: the plug-in
        /// logs the completed run, and the search strategy's crawl request reaches the search
        /// server the service's search settings name (a listener stands in its place).
        /// </summary>
        [Fact]
        public void The_services_eSync_strategies_are_the_search_strategy_and_the_plugin_and_both_act_on_a_completed_run()
        {
            var searchServer = new TcpListener(IPAddress.Loopback, 8983);
            searchServer.Start();
            Task<string> crawlRequest = Task.Run(() =>
            {
                using (TcpClient client = searchServer.AcceptTcpClient())
                {
                    NetworkStream stream = client.GetStream();
                    var request = new StringBuilder();
                    var buffer = new byte[4096];
                    while (!request.ToString().Contains("\r\n0\r\n\r\n"))
                    {
                        request.Append(Encoding.ASCII.GetString(buffer, 0, stream.Read(buffer, 0, buffer.Length)));
                    }
                    byte[] reply = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: 0\r\nConnection: close\r\n\r\n");
                    stream.Write(reply, 0, reply.Length);
                    return request.ToString();
                }
            });
            try
            {
                string bin = AppDomain.CurrentDomain.BaseDirectory;
                // The domain stays until the process ends: Mono 6.8 may crash unloading a domain.
                AppDomain service = AppDomain.CreateDomain("service", null, new AppDomainSetup { ApplicationBase = bin, ConfigurationFile = Path.Combine(bin, "Jallavik.WindowsServices.Core.exe.config") });
                var strategies = (ServiceESyncStrategies)service.CreateInstanceAndUnwrap(typeof(ServiceESyncStrategies).Assembly.FullName, typeof(ServiceESyncStrategies).FullName);

                Assert.Equal(new[] { "Jallavik.Sync.Search.Strategies.ESyncSearchStrategy", "JallavikEsync.JallavikEsyncTest" }, strategies.RunCompleteFromLocal());

                using (EventLog log = new EventLog("Application"))
                {
                    Assert.Equal("ESyncStrategy.NexusSync - OnAfterESyncRunCompleteFromLocal", log.Entries.Cast<EventLogEntry>().Single().Message);
                }
                Assert.True(crawlRequest.Wait(5000));
                Assert.StartsWith("POST /solr/admin/StartIncrementalCrawl ", crawlRequest.Result);
                Assert.Contains("\"CoreName\":\"JallavikCms\"", crawlRequest.Result);
            }
            finally
            {
                searchServer.Stop();
            }
        }
    }
}
