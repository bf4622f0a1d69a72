/*
 * Holds the per-session state for syncing against a remote file sync service. The state includes
 * the channel manager and service channel, the sync profiles, the remote folder path, the list of
 * remote skipped changes and a status writer. Callers fill the public delegate fields with
 * functions that fetch or set hash codes, file attributes and folder checks on the remote side.
 * Static events report each service call and provider step, and an instance event reports skipped
 * uploads. Every raise method catches exceptions thrown by subscribers and writes them out, so a
 * failing handler never reaches the sync code that raised the event.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.FileSync.Framework.DrareZaReference;

using Jallavik.FileSync.Common;
using Microsoft.Synchronization.Files;

namespace Jallavik.FileSync.Framework
{
	public class InitiatingServerRemoteFileSyncProviderState
	{
        /// <summary>
        /// Each instance starts with its own channel manager, and the ChannelManager property can
        /// replace it.
        /// </summary>
        private ChannelManager<IFileSyncServiceChannel> _channelManager = new ChannelManager<IFileSyncServiceChannel>();
        private  BasicSyncProfile _basicProfile;
        /// <summary>
        /// Each instance gets a new writer for the waiting-on-response step, so status output is
        /// not shared between sessions unless a caller assigns the same writer.
        /// </summary>
        private NonVerboseWriter _getSyncStatusDataWriter = NonVerboseWriter.GetNewInstance(PerformingStep.WaitingOnResponse);

        private IFileSyncServiceChannel _fileSyncServiceClient;

        private int _syncCountForBidirectional;

        string _rootDirectoryPath;

        bool _createProviderForSyncSessionCallCompleted;

        private FileSyncStatusInfoList _remoteSkippedChangeList;
        /// <summary>
        /// This is an instance event, so subscribers only hear about skipped uploads from this one
        /// state object.
        /// </summary>
        public event Action<string, Exception> UploadSkipEvent;

        [NonSerialized]
        private ISyncProfileActions _profile;

        /// <summary>
        /// These are public delegate fields rather than properties, so callers assign them
        /// directly. NonSerialized makes formatters that honour the attribute skip them.
        /// </summary>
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

        public int SyncCountForBidirectional
		{
			get { return _syncCountForBidirectional; }
			set { _syncCountForBidirectional = value; }
		}

        /// <summary>
        /// component assigns NonVerboseWriter in case of verbose==false, so that client sees something, while waiting for result.
        /// </summary>
        public NonVerboseWriter GetSyncStatusDataWriter
        {
            get { return _getSyncStatusDataWriter; }
            set { _getSyncStatusDataWriter = value; }
        }

        public bool CreateProviderForSyncSessionCallCompleted
        {
            get { return _createProviderForSyncSessionCallCompleted; }
            set { _createProviderForSyncSessionCallCompleted = value; }
        }

        public IFileSyncServiceChannel FileSyncServiceClient
        {
            get { return _fileSyncServiceClient; }
            set { _fileSyncServiceClient = value; }
        }

        public ChannelManager<IFileSyncServiceChannel> ChannelManager
        {
            get { return _channelManager; }
            set { _channelManager = value; }
        }

        public BasicSyncProfile BasicProfile
        {
            get { return _basicProfile; }
            set { _basicProfile = value; }
        }

        public ISyncProfileActions Profile
        {
            get { return _profile; }
            set { _profile = value; }
        }

        /// <summary>
        /// An auto-property with a compiler-generated backing field, despite its field-style name.
        /// </summary>
        public string _endPointConfigurationName
        {
            get;
            set;
        }

        public FileSyncStatusInfoList RemoteSkippedChangeList
        {
            get { return _remoteSkippedChangeList; }
            set { _remoteSkippedChangeList = value; }
        }

        /// <summary>
        /// Reads and writes the _rootDirectoryPath field.
        /// </summary>
        public string RemoteFolderPath
        {
            get { return _rootDirectoryPath; }
            set { _rootDirectoryPath = value; }
        }

        /// <summary>
        /// Both events are static, so every instance raises to the same subscribers, and a handler
        /// added once sees calls from all sessions.
        /// </summary>
        public static event Action<EndpointAddress, string, DateTime> ServerBeingCalledEvent;
        public static event Action<string, DateTime, bool> FileSyncProviderEvent;

        #region Events--No Need for Explanation
        internal static void RaiseFileSyncProviderEvent(string methodName, DateTime time, bool started)
        {
            // With no subscribers nothing happens. Otherwise any exception from a handler is
            // written to the console and not rethrown.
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


        internal void RaiseUploadSkipEvent(string targetFile, Exception ex)
        {
            if (UploadSkipEvent != null)
            {
                try
                {
                    UploadSkipEvent(targetFile, ex);
                }

                catch (Exception e)
                {
                    // Logs the handler's own exception together with the target file and the
                    // original skip exception that was being reported.
                    ConsoleWriter.WriteLine(e, targetFile, ex);
                }
            }
        }

        /// <summary>
        /// Called before  make call to FileSyncService method
        /// </summary>
        /// <param name="address">EndPointAddress: Not local</param>
        /// <param name="method">FileSync Service method name</param>
        /// <param name="time">Time of Call Initiation</param>
        internal static void RaiseServerBeingCalledEvent(EndpointAddress address, string method, DateTime time)
        {
            // The counter is incremented before the subscriber check, so every call is counted
            // even when nobody listens to the event.
            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();

            if (ServerBeingCalledEvent != null)
            {
                try
                {
                    ServerBeingCalledEvent(address, method, time);
                }
                catch (Exception e)
                {
                    ConsoleWriter.WriteLine(e, address, method, time);
                }
            }
        }

        #endregion
    }
}
