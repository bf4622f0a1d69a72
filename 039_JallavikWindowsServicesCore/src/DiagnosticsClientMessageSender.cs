using System;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Core.DiagnosticsEventReceiverServiceReference;

namespace Jallavik.WindowsServices.Core
{
    /// <summary>
    /// Pushes diagnostics details to the event receiver of one registered diagnostics client. The
    /// receiver's address, binding and contract are those of the client endpoint
    /// "SyncDiagnosticsEventReceiver" of the configuration, with the client's server name as host.
    /// After MaxFailCount failed pushes in a row the sender stops pushing until the client
    /// registers again (ResetFailCount).
    /// </summary>
    public class DiagnosticsClientMessageSender
    {
        public const string EndpointConfigurationName = "SyncDiagnosticsEventReceiver";
        public const int MaxFailCount = 5;

        private int _failCount;

        public string ServerName { get; set; }

        public int FailCount
        {
            get { return _failCount; }
        }

        public void ResetFailCount()
        {
            _failCount = 0;
        }

        /// <summary>Sends the details to the client; a failure is counted and logged, never thrown.</summary>
        public void PushEventDetailsToClient(List<DiagnosticsDetail> details)
        {
            if (details == null || details.Count == 0 || _failCount >= MaxFailCount)
            {
                return;
            }

            ChannelFactory<SyncDiagnosticsEventReceiver> factory = null;
            try
            {
                factory = new ChannelFactory<SyncDiagnosticsEventReceiver>(EndpointConfigurationName);
                UriBuilder address = new UriBuilder(factory.Endpoint.Address.Uri);
                address.Host = ServerName;
                SyncDiagnosticsEventReceiver receiver = factory.CreateChannel(new EndpointAddress(address.Uri));
                receiver.PushEventDetails(details.ToArray());
                ((IClientChannel)receiver).Close();
                factory.Close();
                _failCount = 0;
            }
            catch (Exception e)
            {
                _failCount++;
                if (factory != null)
                {
                    factory.Abort();
                }
                DebugWriter.WriteLine("warning", string.Format("Pushing diagnostics details to {0} failed ({1} of {2}): {3}", ServerName, _failCount, MaxFailCount, e.Message));
            }
        }
    }
}
