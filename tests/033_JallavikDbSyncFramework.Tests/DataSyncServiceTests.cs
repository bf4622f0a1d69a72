/*
 * Hosts the sync service in-process over net.tcp on a free loopback port and drives it through its
 * generated client. xUnit builds a new instance for each test and disposes it afterwards, so every
 * test gets its own host, opened in the constructor and closed in Dispose. Connect opens a session
 * whose connection string points at port 1 on loopback with a two-second timeout, so any call that
 * needs the database fails, as the fault test expects.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Framework.DataSyncService;
using Microsoft.Synchronization;
using Xunit;

namespace Jallavik.DbSync.Framework.Tests
{
    /// <summary>The data sync service hosted on 127.0.0.1 and called through its client.</summary>
    public class DataSyncServiceTests : IDisposable
    {
        private readonly ServiceHost _host;
        private readonly string _address;

        public DataSyncServiceTests()
        {
            // Port 0 makes the OS pick a free port, which is read back and released for the
            // service host to bind.
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            int port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            _address = "net.tcp://127.0.0.1:" + port + "/DataSyncService";
            _host = new ServiceHost(typeof(Jallavik.DbSync.Service.DataSyncService));
            // The client in Connect uses the same unsecured NetTcpBinding; the two bindings must
            // match or the channel cannot be set up.
            _host.AddServiceEndpoint(typeof(IDataSyncService), new NetTcpBinding(SecurityMode.None), _address);
            _host.Open();
        }

        public void Dispose()
        {
            _host.Close();
        }

        private DataSyncServiceClient Connect()
        {
            DataSyncServiceClient client = new DataSyncServiceClient(new NetTcpBinding(SecurityMode.None), new EndpointAddress(_address));
            // Initialize opens the session that every later call uses, so it has to run before any
            // test call.
            client.Initialize(new SyncSessionData { ScopeName = "jallavik", ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=cms;Connect Timeout=2" }, new DataSyncRequest());
            return client;
        }

        [Fact]
        public void UploadedBatchFileIsKeptForItsPeer()
        {
            DataSyncServiceClient client = Connect();
            // A fresh name for each run, so a batch left by an earlier run cannot make the first
            // check come out true.
            string batch = Guid.NewGuid().ToString("N") + ".batch";
            Assert.False(client.HasUploadedBatchFile(batch, "peer1"));
            client.UploadBatchFile(batch, new byte[] { 1, 2, 3 }, "peer1");
            Assert.True(client.HasUploadedBatchFile(batch, "peer1"));
            // The same file name under another peer is not found, so uploads are kept per peer.
            Assert.False(client.HasUploadedBatchFile(batch, "peer2"));
            client.Cleanup(null);
        }

        [Fact]
        public void DatabaseErrorComesBackAsTheContractFault()
        {
            DataSyncServiceClient client = Connect();
            FaultException<DataSyncFaultException> fault = Assert.Throws<FaultException<DataSyncFaultException>>(() => client.GetServerInfo());
            Assert.False(string.IsNullOrEmpty(fault.Detail.Message));
            client.Abort();
        }

        [Fact]
        public void OneWayApplyChangesReportsItsErrorWithTheNextStatisticsOnce()
        {
            DataSyncServiceClient client = Connect();
            // No provider was set up for the session, so applying the batch fails on the service.
            client.ApplyChanges(ConflictResolutionPolicy.SourceWins, new ChangeBatch(new SyncIdFormatGroup(), new SyncKnowledge(), new ForgottenKnowledge()), null);
            // The one-way call returns before the service fails, so its error only arrives with
            // the next statistics request.
            Assert.False(string.IsNullOrEmpty(client.GetSessionStatistics().Error));
            // A second request comes back without the error, so each error is reported once.
            Assert.Null(client.GetSessionStatistics().Error);
            client.Abort();
        }
    }
}
