using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Threading;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Core;
using Jallavik.WindowsServices.Core.DiagnosticsEventReceiverServiceReference;
using Xunit;

namespace Jallavik.WindowsServices.Core.Tests
{
    public class SyncServiceStartTests
    {
        /// <summary>
        /// Single matches hosting the given receiver object. With no synchronization context, the
        /// push runs on a WCF thread and does not wait on the test thread, which is blocked in
        /// Wait.
        /// </summary>
        [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, UseSynchronizationContext = false)]
        private class Receiver : SyncDiagnosticsEventReceiver
        {
            public readonly ManualResetEventSlim Pushed = new ManualResetEventSlim();
            /// <summary>
            /// Set before Pushed is signalled, so it can be read once Wait returns true.
            /// </summary>
            public DiagnosticsDetail[] Details;

            public void PushEventDetails(DiagnosticsDetail[] details)
            {
                Details = details;
                Pushed.Set();
            }
        }

        /// <summary>
        /// The built service, started as the README starts it, answers a diagnostics client's
        /// registration on 127.0.0.1 and pushes its initial state to that client's receiver.
        /// </summary>
        [Fact]
        public void StartedServiceRegistersADiagnosticsClientAndPushesItsState()
        {
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Jallavik.WindowsServices.Core.exe");
            var receiver = new Receiver();
            var receiverHost = new ServiceHost(receiver);
            // The address the service is expected to push diagnostics to for a client registered
            // as 127.0.0.1.
            receiverHost.AddServiceEndpoint(typeof(SyncDiagnosticsEventReceiver), new BasicHttpBinding(), "http://127.0.0.1:8734/SyncDiagnosticsEventReceiver.svc");
            receiverHost.Open();
            var start = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
            start.WorkingDirectory = Path.GetDirectoryName(exe);
            // Removes the runner's MONO_, DOTNET_ and VSTEST variables, so the child process does
            // not inherit the test host's runtime settings. ToList copies the names first, because
            // the collection is changed inside the loop.
            foreach (string name in start.EnvironmentVariables.Keys.Cast<string>().Where(n => n.StartsWith("MONO_") || n.StartsWith("DOTNET_") || n.StartsWith("VSTEST")).ToList())
            {
                start.EnvironmentVariables.Remove(name);
            }
            // Makes Mono map file paths regardless of case and separator, which the Windows-style
            // paths in the service rely on.
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            var output = new System.Text.StringBuilder();
            var started = new ManualResetEventSlim();
            using (Process service = new Process { StartInfo = start })
            {
                service.OutputDataReceived += (sender, e) =>
                {
                    output.AppendLine(e.Data);
                    // e.Data is null when the stream closes, so it is checked before Contains.
                    if (e.Data != null && e.Data.Contains("Sync service started"))
                    {
                        started.Set();
                    }
                };
                service.ErrorDataReceived += (sender, e) => output.AppendLine(e.Data);
                service.Start();
                service.BeginOutputReadLine();
                service.BeginErrorReadLine();
                try
                {
                    // On timeout the captured output becomes the failure message.
                    Assert.True(started.Wait(TimeSpan.FromSeconds(60)), output.ToString());

                    var factory = new ChannelFactory<ISyncDiagnosticsService>(new BasicHttpBinding(), "http://127.0.0.1:8732/Jallavik.WindowsServices.Core/SyncDiagnosticsService.svc");
                    factory.CreateChannel().RegisterClient("127.0.0.1");
                    factory.Close();

                    Assert.True(receiver.Pushed.Wait(TimeSpan.FromSeconds(20)));
                    Assert.Equal("Initialization", receiver.Details[0].TextValue);
                    // The first detail's text values are keyed by the status name, and a freshly
                    // started service reports that it is not syncing for a client.
                    Assert.Equal("False", receiver.Details[0].TextValues[ServiceSyncStatus.StatusModified.CurrentlySyncingForClient.ToString()]);
                    Assert.Contains(receiver.Details, d => d.ItemType == VisualizedItemType.LoadBalanceQueue && d.NumericValue == 0);
                }
                finally
                {
                    // Kills the child process only if it is still running, so a failed test does
                    // not leave it running.
                    if (!service.HasExited)
                    {
                        service.Kill();
                    }
                    receiverHost.Abort();
                }
            }
        }
    }
}
