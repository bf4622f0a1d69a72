using System;
using System.Threading;
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Framework
{
    /// <summary>
    /// The state of the provider that stands for the initiating server on the peer server: the two
    /// signals between the service call that brings each change batch (ParentThread, which it
    /// waits on) and the sync thread that applies it (SyncProgress, which it waits on for the next
    /// batch), and whether the initiating server's last batch has been applied.
    /// </summary>
    public class PeerServerRemoteFileSyncProviderState
    {
        private readonly AutoResetEvent _parentThread = new AutoResetEvent(false);
        private readonly AutoResetEvent _syncProgress = new AutoResetEvent(false);

        public static event Action<string, DateTime, bool> FileSyncProviderEvent;

        internal static void RaiseFileSyncProviderEvent(string methodName, DateTime time, bool started)
        {
            if (FileSyncProviderEvent != null)
            {
                try
                {
                    FileSyncProviderEvent(methodName, time, started);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e);
                }
            }
        }

        /// <summary>Set by the sync thread when the batch it was handed has been applied (or the sync ended).</summary>
        public AutoResetEvent ParentThread
        {
            get { return _parentThread; }
        }

        /// <summary>Set by the service call that brought the next batch.</summary>
        public AutoResetEvent SyncProgress
        {
            get { return _syncProgress; }
        }

        public bool SyncComplete { get; set; }
    }
}
