using System;
using System.ServiceModel;
using Jallavik.Cms.Sync.Client;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication;
using Jallavik.Sync.Entities;
using Xunit;

namespace Jallavik.Cms.Sync.Client.Tests
{
    /// <summary>The client over WCF to the sync service's own classes, hosted on 127.0.0.1 as the service opens them.</summary>
    public class SyncServiceTests
    {
        private static ServiceHost Host<TService, TContract>(string path)
        {
            var host = new ServiceHost(typeof(TService));
            host.AddServiceEndpoint(typeof(TContract), FileSyncUtils.GetBindingForCommunication(), "http://127.0.0.1:8732/" + path);
            host.Open();
            return host;
        }

        [Fact]
        public void The_client_asks_the_sync_service_whether_its_queue_is_on()
        {
            ServiceHost host = Host<SyncQueueService, ISyncQueueService>("Jallavik.Sync.Communication/SyncQueueServiceTLS.svc");
            try
            {
                Assert.True(SyncQueue.IsQueueEnabledAtEWSLevel());
            }
            finally
            {
                host.Close();
            }
        }
    }
}
