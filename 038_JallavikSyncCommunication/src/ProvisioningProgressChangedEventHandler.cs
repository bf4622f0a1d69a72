/*
 * Accumulates provisioning progress messages into one growing log and, after each message, saves
 * the whole log so far as a status record.
 */
using Jallavik.Cloud;
using Jallavik.FileSync.Common;
using System;
using System.Text;

namespace Jallavik.Sync.Communication
{
    using System;

    [Serializable]
    internal class ProvisioningProgressChangedEventHandler : BaseSyncEventHandler
    {
        public StringBuilder RaiseStatus { get { return _raiseStatus; } }
        /// <summary>
        /// Never cleared, so each saved record holds every message received so far, not just the
        /// latest one.
        /// </summary>
        private StringBuilder _raiseStatus = new StringBuilder();

        internal ProvisioningProgressChangedEventHandler(ISyncProfile profile) : base(profile)
        {
        }

        internal void Provisioning_ProgressChanged(object sender, CloudCommandProgressEventArgs e)
        {
            try
            {
                // The lock stops appends and the saved snapshot from interleaving when events
                // arrive on more than one thread.
                lock (_raiseStatus)
                {
                    // Each entry is the UTC time in long time format, the message and a trailing
                    // "|", on its own line.
                    this._raiseStatus.AppendLine(string.Format("{0:T}", DateTime.UtcNow) + " " + e.Message + "|");

                    SyncStatusInfoList.SaveSyncInformation(_profile,
                        SyncStatusCode.PROVISIONING_PROGRESS_CHANGED,
                        _profile.RequestState.StatusInfo,
                        StatusType.DATABASE,
                        this._raiseStatus.ToString(), "");
                }
            }
            catch (Exception ex)
            {
                // Errors are logged with the sender and event and are not rethrown to the event
                // raiser.
                ConsoleWriter.WriteLine(ex, sender, e);
            }
        }
    }
}
