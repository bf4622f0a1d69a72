/*
 * Holds the state of one file sync provider: the root folder, the sync profile and its actions, a
 * bidirectional sync counter, initialization flags, the knowledge file name with its lock guid,
 * and a map of changes being applied. Callers plug in delegates that fetch remote hash codes,
 * remote file attributes and remote folder checks; these and the profile are marked NonSerialized.
 * A static event reports provider method activity, and one static lock object is shared by every
 * instance.
 */
using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Framework
{
    public class InitiatingServerLocalFileSyncProviderState
    {
        private int _syncCountForBiDirSync;
        private ISyncProfile _syncParams;
        private string _rootDirectoryPath; // if C:\inetpub\wwwroot\MyWeb
        private bool _initialized;
        private bool _initializing;
        [NonSerialized]
        private ISyncProfileActions _profile;

        /// <summary>
        /// Each key appears once, because AddChanges skips keys that are already present.
        /// </summary>
        private Dictionary<string, string> _applyingChanges = new Dictionary<string, string>();

        [NonSerialized]
        public Func<List<FileHashCode>, ActionResult<FileHashCode>> RemoteHashCodeRetrieverFunction;
        [NonSerialized]
        public Func<List<SyncedFileAttributes>,ActionResult<SyncedFileAttributes>> RemoteFileAttributesRetrieverFunction;
        [NonSerialized]
        public Func<string, ActionResultBoolean> IsRemotePathFolder;

        public static event Action<string, DateTime, bool> FileSyncProviderEvent;

        /// <summary>
        /// Handler exceptions are written to the console and swallowed, so a failing subscriber
        /// never breaks the sync call; later handlers in a multicast chain do not run after one
        /// throws.
        /// </summary>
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

        /// <summary>
        /// Returns the live dictionary rather than a copy, so later AddChanges calls show up in it
        /// and callers can change it.
        /// </summary>
        public Dictionary<string, string> GetPreview()
        {
            return ApplyingChanges;
        }

        /// <summary>
        /// The first value for a key wins: adding ("a","1") and then ("a","2") leaves "a" mapped to
        /// "1".
        /// </summary>
        internal void AddChanges(string key, string value)
        {
            if (!ApplyingChanges.ContainsKey(key))
            {
                ApplyingChanges.Add(key, value);
            }
        }

        /// <summary>
        /// Stays Guid.Empty until a caller assigns a lock guid.
        /// </summary>
        private Guid _knowledgeFileNameLockGuid = Guid.Empty;
        private NonVerboseWriter _setupWaitLogWriter = NonVerboseWriter.GetNewInstance(5, WriterType.Console);

        public string RootDirectoryPath
        {
            get { return _rootDirectoryPath; }
            set { _rootDirectoryPath = value; }
        }

        public int SyncCountForBiDirSync
        {
            get { return _syncCountForBiDirSync; }
            set { _syncCountForBiDirSync = value; }
        }

        public bool Initialized
        {
            get { return _initialized; }
            set { _initialized = value; }
        }

        public bool Initializing
        {
            get { return _initializing; }
            set { _initializing = value; }
        }

        public Dictionary<string, string> ApplyingChanges
        {
            get { return _applyingChanges; }
        }

        public Guid KnowledgeFileNameLockGuid
        {
            get { return _knowledgeFileNameLockGuid; }
            set { _knowledgeFileNameLockGuid = value; }
        }

        private string _knowledgeFileName;

        public string KnowledgeFileName
        {
            get { return _knowledgeFileName; }
            set { _knowledgeFileName = value; }
        }

        /// <summary>
        /// Static, so every instance locks on the same object.
        /// </summary>
        private static object _fileSyncKnowledgeUsageSyncLock = new object();
        public static object FileSyncKnowledgeUsageSyncLock 
        { 
            get{return _fileSyncKnowledgeUsageSyncLock;}
        }

        public ISyncProfileActions Profile
        {
            get { return _profile; }
            set { _profile = value; }
        }

        public ISyncProfile SyncProfile
        {
            get { return _syncParams; }
            set { _syncParams = value; }
        }
    }
}
