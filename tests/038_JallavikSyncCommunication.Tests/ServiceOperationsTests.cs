/*
 * Runs the scheduled sync communication service's operations inside a separate application domain
 * that loads the service's settings from ServiceOperations.config. The tests then check what each
 * operation reaches. A DCC run is traced to a local WCF peer that records the request it receives.
 * A cloud command is checked through the status entries the profile collects. The remote client
 * list is checked against the certificate files beside the binaries. ServiceOperations is the
 * object that crosses into that domain. It turns each operation's failure into text so the tests
 * can compare it with expected strings.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using Jallavik.Cloud.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;
using Jallavik.FileSync.Common;
using Xunit;

namespace Jallavik.Sync.Communication.Tests
{
    /// <summary>The data sync service's Initialize and Cleanup, as a peer that records the request it was handed.</summary>
    [ServiceContract(Name = "IDataSyncService", Namespace = "http://jallavik.com/datasync", SessionMode = SessionMode.Required)]
    public interface IRecordingPeer
    {
        /// <summary>
        /// Starts the peer's required session; the service calls this first, and the recorded
        /// request is what the DCC test inspects.
        /// </summary>
        [OperationContract(Action = "http://jallavik.com/datasync/IDataSyncService/Initialize", ReplyAction = "http://jallavik.com/datasync/IDataSyncService/InitializeResponse")]
        void Initialize(SyncSessionData param, DataSyncRequest request);

        /// <summary>
        /// IsInitiating is false and IsTerminating is true, so Cleanup can only follow Initialize
        /// within a session, and it closes that session.
        /// </summary>
        [OperationContract(IsInitiating = false, IsTerminating = true, Action = "http://jallavik.com/datasync/IDataSyncService/Cleanup", ReplyAction = "http://jallavik.com/datasync/IDataSyncService/CleanupResponse")]
        void Cleanup(Dictionary<string, object> param);
    }

    public class RecordingPeer : IRecordingPeer
    {
        /// <summary>
        /// Static because the ServiceHost creates the peer instances, so the test has no instance
        /// to read from; it keeps the last request received.
        /// </summary>
        public static DataSyncRequest Request;

        public void Initialize(SyncSessionData param, DataSyncRequest request)
        {
            Request = request;
        }

        public void Cleanup(Dictionary<string, object> param)
        {
        }
    }

    /// <summary>The scheduled sync communication service's operations, run in a domain with the service's settings (ServiceOperations.config).</summary>
    public class ServiceOperations : MarshalByRefObject
    {
        /// <summary>
        /// Gives null on success, or "exception type full name: message" on failure, so a failure
        /// comes back as a string rather than being thrown from the other domain.
        /// </summary>
        private static string Run(Action operation)
        {
            try
            {
                operation();
                return null;
            }
            catch (Exception e)
            {
                return e.GetType().FullName + ": " + e.Message;
            }
        }

        public string RunDcc(BasicSyncProfile profile)
        {
            return Run(() => new SyncCommunicationScheduledService().RunDCC(profile));
        }

        /// <summary>The error, then the profile's status entries (code: message).</summary>
        public string[] CloudDeployment(SyncProfileActions profile, CloudCommandType command)
        {
            string error = Run(() => new SyncCommunicationScheduledService().CloudDeployment(profile, command, ProfileType.Amazon));
            // The first element is the error, or null. Then each status entry follows as "code:
            // message", in the profile's order. The status is read inside the service domain,
            // right after the call.
            return new[] { error }.Concat(profile.RequestState.StatusInfo.Select(s => s.StatusCode + ": " + s.StatusMessage)).ToArray();
        }

        public string[] GetRemoteClients()
        {
            return new SyncCommunicationScheduledService().GetRemoteClients();
        }
    }

    public class ServiceOperationsTests
    {
        /// <summary>
        /// Creates a single service domain the first time any test uses Service, and all the tests
        /// share it.
        /// </summary>
        private static readonly Lazy<ServiceOperations> Service = new Lazy<ServiceOperations>(() =>
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            // The domain stays until the process ends: Mono 6.8 may crash unloading a domain.
            AppDomain domain = AppDomain.CreateDomain("service", null, new AppDomainSetup { ApplicationBase = bin, ConfigurationFile = Path.Combine(bin, "ServiceOperations.config") });
            return (ServiceOperations)domain.CreateInstanceAndUnwrap(typeof(ServiceOperations).Assembly.FullName, typeof(ServiceOperations).FullName);
        });

        [Fact]
        public void A_pull_profiles_DCC_hands_the_peer_the_pull_and_stops_at_SQL_Server()
        {
            // Port 0 lets the OS choose an unused loopback port. The listener is stopped so the
            // peer host can bind that same port.
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            string peer = "net.tcp://127.0.0.1:" + ((IPEndPoint)free.LocalEndpoint).Port + "/Jallavik.DbSync.Service/DataSyncService.svc";
            free.Stop();
            var host = new ServiceHost(typeof(RecordingPeer));
            host.AddServiceEndpoint(typeof(IRecordingPeer), new NetTcpBinding(SecurityMode.None), peer);
            host.Open();
            try
            {
                // Port 1 on loopback has no SQL Server listening, and the two-second timeout makes
                // the connection fail quickly, so the run stops with a SqlException.
                const string database = "Data Source=127.0.0.1,1;Initial Catalog=cms;Connect Timeout=2";
                var profile = new BasicSyncProfile { SyncDirection = SyncDirection.Pull, LocalSiteConnString = database, RemoteSiteConnString = database, RemoteUrl = peer, SyncID = "12" };

                string error = Service.Value.RunDcc(profile);

                Assert.StartsWith("System.Data.SqlClient.SqlException", error);
                // Pull is Upload: the check corrects the local side from the peer's conflicts.
                Assert.Equal(Direction.Pull, RecordingPeer.Request.Direction);
            }
            finally
            {
                // Abort tears the host down at once, whether the test passed or failed, without
                // waiting for open sessions to close.
                host.Abort();
            }
        }

        [Fact]
        public void An_Amazon_command_reaches_the_provisioning_service_whose_progress_and_failure_go_to_the_profiles_status()
        {
            var request = new CloudServiceRequest
            {
                ContainerConfigName = "amazon",
                ServiceArguments = new ServiceArguments { AccessKey = "AKIAEXAMPLE", SecretKey = "secret", ComputeArguments = new ComputeArguments { Name = "stack1", Location = "us-east-1" } }
            };
            // A unique site folder under temp, so runs do not collide; it is removed afterwards
            // only if the run created it.
            string site = Path.Combine(Path.GetTempPath(), "p038-cloud-" + Guid.NewGuid().ToString("N"));
            var profile = new SyncProfileActions { SitePath = site, SyncID = "7", ExternalArgs = Cloud.Common.Serializer.Serialize(request) };
            try
            {
                string[] result = Service.Value.CloudDeployment(profile, CloudCommandType.Halt);

                // Expected order: the EC2 failure first, then the start entry, one progress entry
                // ending in "|" and a newline, and the failure entry.
                Assert.StartsWith("Amazon.EC2.AmazonEC2Exception", result[0]);
                Assert.Equal("CloudDeploymentStarted: ", result[1]);
                Assert.StartsWith("PROVISIONING_PROGRESS_CHANGED: ", result[2]);
                Assert.EndsWith(" Getting the hosted service status...|" + Environment.NewLine, result[2]);
                Assert.Equal("CloudDeploymentFailed: ", result[3]);
            }
            finally
            {
                if (Directory.Exists(site)) Directory.Delete(site, true);
            }
        }

        [Fact]
        public void The_remote_clients_are_the_configured_public_certificates_and_the_certificate_files_beside_the_service()
        {
            // Written into the base directory, which is also the service domain's ApplicationBase,
            // so it sits beside the service; peer1 is expected from the configuration.
            string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "peer2_SyncClient.cer");
            File.WriteAllText(file, "");
            try
            {
                Assert.Equal(new[] { "peer1_SyncClient.cer", "peer2_SyncClient.cer" }, Service.Value.GetRemoteClients());
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
