/*
 * Downloads a remote file's stream into a local temporary file and repoints the data retriever at
 * that copy. When hash codes or attributes will be needed later, it also records the
 * remote-to-temp pairing in a shared lookup. That lookup has the shape the attribute and hash
 * downloaders take as input. A lock guards it, and the lock is exposed so other code can
 * coordinate on it.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace Jallavik.FileSync.Common
{
    public class RemoteFileStreamDownloader
    {
        /// <summary>
        /// Maps a remote absolute path to its temp file path. Writes here happen under the lock
        /// below.
        /// </summary>
        private Dictionary<string, string> _remoteFilePathToLocalPathLookUp = new Dictionary<string, string>();

        /// <summary>
        /// Returns the live dictionary, not a copy, so readers that may run during downloads should
        /// hold RemoteFilePathToLocalPathLookUpSyncLock.
        /// </summary>
        public Dictionary<string, string> RemoteFilePathToLocalPathLookUp
        {
            get { return _remoteFilePathToLocalPathLookUp; }
        }

        private object _remoteFilePathToLocalPathLookUpSyncLock = new object();

        public object RemoteFilePathToLocalPathLookUpSyncLock
        {
            get { return _remoteFilePathToLocalPathLookUpSyncLock; }
        }

        /// <summary>
        /// Returns null when the retriever has no source path, when every download attempt returns
        /// null, or when an exception occurs.
        /// </summary>
        public Stream GetStreamFromRemote(BaseFileDataRetriever dataRetriever, string remoteUrl)
        {
            if (dataRetriever == null || dataRetriever.AbsoluteSourceFilePath == null || dataRetriever.AbsoluteSourceFilePath.Trim().Length == 0) { return null; }
            var channelManager = new ChannelManager<Common.FileHelperServiceReference.IFileHelperSyncServiceChannel>();
            try
            {
                var fileHelperSyncServiceChannel = channelManager.GetStreamedChannel(ServerUrlParser.GetFileHelperSyncServiceUrl(remoteUrl));
                var remoteAbsoluteFilePath = dataRetriever.AbsoluteSourceFilePath;
                var tryCount = 0;
                Common.FileSyncServiceDownloadInfo downloadResult = null;
                // Makes up to 5 attempts with a 5000 ms pause after each null reply. If all five
                // fail, about 25 seconds is spent waiting before the method returns null.
                while (downloadResult == null && tryCount < 5)
                {
                    downloadResult =
                        fileHelperSyncServiceChannel.DownloadStream(new Common.FileSyncServiceDownloadRequest { path = remoteAbsoluteFilePath });
                    // The counter is incremented once per attempt, not once per file.
                    JallavikWinServicePerfCounters.Default.IncrementPeerServerFileSyncTotalFileDownloadRequests();
                    if (downloadResult == null)
                    {
                        System.Threading.Thread.Sleep(5000);
                        tryCount++;
                    }
                }

                if (downloadResult != null)
                {
                    string tempFilePath;
                    Stream remoteStream = FileSyncUtils.WriteToTempFile(downloadResult.FileByteStream, out tempFilePath, true, remoteAbsoluteFilePath);
                    // From here on, the retriever's source path points at the local temp copy
                    // instead of the remote file.
                    dataRetriever.AbsoluteSourceFilePath = tempFilePath;
                    DebugWriter.WriteLine("filesync", string.Format("The temp filePath={0} for remoteFilePath={1}", tempFilePath, remoteAbsoluteFilePath), LogLevel.Warning);
                    // The pairing is recorded only when a later hash or attribute step can use it.
                    if (CommonConfig.UseOriginalFileHashForTempFilesDuringFileSync() || dataRetriever.RemoteFileAttributesRetrieverFunction != null)
                    {
                        lock (_remoteFilePathToLocalPathLookUpSyncLock)
                        {
                            // A repeated remote path replaces the earlier pair with the newest
                            // temporary copy.
                            _remoteFilePathToLocalPathLookUp[remoteAbsoluteFilePath] = tempFilePath;
                        }
                    }
                    return remoteStream;
                }
            }
            catch (Exception e)
            {
                // After logging, control falls through to the final return null.
                ConsoleWriter.WriteLine(e, dataRetriever);
            }
            finally
            {
                if (channelManager != null)
                {
                    // Runs on every exit, including the successful return of the stream, so the
                    // channel is closed before the caller reads the temp file stream.
                    channelManager.Close();
                }
            }
            return null;
        }
    }
}
