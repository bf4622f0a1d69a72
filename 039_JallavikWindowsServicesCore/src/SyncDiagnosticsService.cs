/*
 * Keeps a registry of diagnostics clients and, for each, a message sender that pushes diagnostics
 * details to it. Both live in shared static collections in DiagnosticsServiceState, each guarded
 * by its own lock. When both locks are needed, the lookup lock is taken first and the senders lock
 * second. Re-registering a known server reuses its sender after resetting its fail count, or
 * builds one if none matches. Unregistering removes both entries and unsubscribes the sender from
 * the diagnostics event.
 */
#region

using System.Linq;
using System.ServiceModel;
using Jallavik.FileSync.Common;

#endregion

namespace Jallavik.WindowsServices.Core
{
    /// <summary>
    ///     Diagnostics Service registers diagnostics clients so as to send them push notifications.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.PerCall, ConcurrencyMode = ConcurrencyMode.Multiple,
        UseSynchronizationContext = false, IncludeExceptionDetailInFaults = true)]
    public class SyncDiagnosticsService : ISyncDiagnosticsService
    {
        // Implements diagnostics client regitration so as to sent push noifications
        public void RegisterClient(string serverName)
        {
            DiagnosticsClientMessageSender msgSender;

            // The lookup lock stays held through the sender search and any sender creation, so the
            // nested senders lock is always taken second, the same order UnregisterClient uses.
            lock (DiagnosticsServiceState.DiagnosticsClientLookUpSyncLock)
            {
                if (DiagnosticsServiceState.DiagnosticsClientLookUp.ContainsKey(serverName))
                {
                    // diagnostics client already registered.
                    msgSender = null;

                    lock (DiagnosticsServiceState.DiagnosticsClientMessageSendersSyncLock)
                    {
                        // Senders are matched by lowercased server names, so "SrvA" and "srva"
                        // find the same sender; the lookup key check above uses the dictionary's
                        // own comparison.
                        msgSender =
                            DiagnosticsServiceState.DiagnosticsClientMessageSenders.Where(
                                p => p.ServerName.ToLower() == serverName.ToLower()).FirstOrDefault();
                    }

                    if (msgSender == null)
                    {
                        // A registered client with no matching sender gets a fresh one;
                        // CreateMessageSender takes the senders lock itself, after the lookup lock
                        // held here.
                        CreateMessageSender(serverName);
                        DebugWriter.WriteLine(
                            string.Format("Created Diagnostics client message sender for server {0}.", serverName));
                    }
                    else
                    {
                        // The existing sender is kept rather than replaced, so its event
                        // subscription stays in place and only its fail count starts over.
                        msgSender.ResetFailCount();
                    }

                    DebugWriter.WriteLine("info", string.Format("Diagnostics client already registered for server {0}.", serverName));
                    return;
                }
            }

            var diagnosticsClient = new SyncDiagnosticsServiceClient();
            // Each new registration gets a new Guid, even for a server name seen before.
            diagnosticsClient.ClientId = System.Guid.NewGuid();
            diagnosticsClient.ServerName = serverName;

            CreateMessageSender(serverName);

            lock (DiagnosticsServiceState.DiagnosticsClientLookUpSyncLock)
            {
                // The indexer overwrites any entry already stored under this key instead of
                // throwing as Add would.
                DiagnosticsServiceState.DiagnosticsClientLookUp[serverName] = diagnosticsClient;
            }

            DebugWriter.WriteLine("info", string.Format("Registered Diagnostics client for server {0}.", serverName));
        }

        // Removes the diagnostics client registration and stops its push notifications
        public void UnregisterClient(string serverName)
        {
            DiagnosticsClientMessageSender msgSender = null;

            lock (DiagnosticsServiceState.DiagnosticsClientLookUpSyncLock)
            {
                if (DiagnosticsServiceState.DiagnosticsClientLookUp.ContainsKey(serverName))
                {
                    SyncDiagnosticsServiceClient diagnosticsClient =
                        DiagnosticsServiceState.DiagnosticsClientLookUp[serverName];
                    // The lookup entry is removed even if no sender is found below; in that case
                    // only the lookup entry goes away.
                    DiagnosticsServiceState.DiagnosticsClientLookUp.Remove(serverName);

                    lock (DiagnosticsServiceState.DiagnosticsClientMessageSendersSyncLock)
                    {
                        msgSender =
                            DiagnosticsServiceState.DiagnosticsClientMessageSenders.Where(
                                p => p.ServerName.ToLower() == diagnosticsClient.ServerName.ToLower()).FirstOrDefault();

                        if (msgSender != null)
                        {
                            DiagnosticsServiceState.DiagnosticsClientMessageSenders.Remove(msgSender);

                            // Without this unsubscription, the event would keep calling the sender
                            // after it left the list.
                            ServiceEventHandler.DiagnosticsDetailsCreatedEvent -= msgSender.PushEventDetailsToClient;

                            DebugWriter.WriteLine(
                                string.Format("Diagnostics client un-registered for server {0}.", serverName));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The initialization message goes out before the sender is subscribed to the event and
        /// before it joins the shared list.
        /// </summary>
        private void CreateMessageSender(string serverName)
        {
            var msgSender = new DiagnosticsClientMessageSender();
            msgSender.ServerName = serverName;

            var diagStateInitializer = new DiagnosticsStateInitializer();
            // Sends intialization notification to diagnostics client.
            diagStateInitializer.SendInitializationMessageToClient(msgSender);

            ServiceEventHandler.DiagnosticsDetailsCreatedEvent += msgSender.PushEventDetailsToClient;

            lock (DiagnosticsServiceState.DiagnosticsClientMessageSendersSyncLock)
            {
                DiagnosticsServiceState.DiagnosticsClientMessageSenders.Add(msgSender);
            }
        }
    }
}
