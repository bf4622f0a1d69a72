using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Framework
{
    /// <summary>
    /// The state of the file sync provider on the peer (receiving) server, in the style of the
    /// initiating server's provider states: the synced folder, the profile, the change applier
    /// of the session and the delegates that reach the initiating server.
    /// </summary>
    public class PeerServerLocalFileSyncProviderState
    {
        [NonSerialized]
        public Func<List<FileHashCode>, ActionResult<FileHashCode>> RemoteHashCodeRetrieverFunction;
        [NonSerialized]
        public Func<List<SyncedFileAttributes>, ActionResult<SyncedFileAttributes>> RemoteFileAttributesRetrieverFunction;
        [NonSerialized]
        public Action<List<string>, List<FileHashCode>, List<string>> SetHashCodesForRemoteFilesAction;
        [NonSerialized]
        public Action<List<string>, List<SyncedFileAttributes>, List<string>> SetFileAttributesForRemoteFilesAction;
        [NonSerialized]
        public Func<string, ActionResultBoolean> IsRemotePathFolder;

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

        public string RootDirectoryPath { get; set; }

        public ISyncProfile BasicProfile { get; set; }

        /// <summary>The change applier information of the session (a copy of the session context's).</summary>
        public byte[] ChangeApplierInfo { get; set; }
    }
}
