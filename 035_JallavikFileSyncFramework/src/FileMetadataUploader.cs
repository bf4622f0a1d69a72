/*
 * Sends per-file metadata for the current batch to the remote side through callbacks on the
 * uploader's provider state. SetMetadataForRemoteFiles sends hash codes when the hash lookup has
 * at least one entry and a hash setter callback is set; otherwise it sends file attributes. Both
 * paths read shared lookups owned by the BaseParallelFileUploader, each guarded by its own lock
 * object. They map every key to its real file name through the real-name lookup, then pass keys,
 * values and names as three lists whose positions match. Up to 250 entries go in one call; larger
 * sets are partitioned by 250 and sent either in parallel or in sequence, depending on
 * configuration.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Framework
{
    /// <summary>
    /// Encapsulates logic for uploading all file metadata.
    /// This includes file attributes, or if available, faster hashes.
    /// </summary>
    internal class FileMetadataUploader
    {
        /// <summary>
        /// Owns every lookup and lock object this class reads; it is assigned once, in the
        /// constructor.
        /// </summary>
        private BaseParallelFileUploader _parallelFileUploader;

        internal FileMetadataUploader(BaseParallelFileUploader uploader)
        {
            _parallelFileUploader = uploader;
        }

        #region -- File Attribute Setter Methods - -
        
        /// <summary>
        /// The hash-lookup count is taken under its lock, but the lock is released before either
        /// path runs, so each path counts again for itself.
        /// </summary>
        internal void SetMetadataForRemoteFiles(BaseCachedChangeDataRetriever changeDataRetriever)
        {            
            int cnt = 0;
            lock (_parallelFileUploader.RemoteHashCodeSetLookUpSyncLock)
            {
                cnt = _parallelFileUploader.RemoteHashCodeSetLookUp.Count;
            }

            // Example: with 3 hash entries and no SetHashCodesForRemoteFilesAction, the attribute
            // path runs; with an empty hash lookup, the attribute path runs even when the hash
            // setter is set.
            if (cnt >= 1 && _parallelFileUploader.ProviderState.SetHashCodesForRemoteFilesAction != null)
            {
                // hash code setter logic.
                SetHashCodesForRemoteFiles(changeDataRetriever);
            }
            else
            {
                // Use file attribute setter logic.
                SetFileAttributesForRemoteFiles(changeDataRetriever);
            }
        }

        private void SetFileAttributesForRemoteFiles(BaseCachedChangeDataRetriever changeDataRetriever)
        {
            DebugWriter.WriteLine("filesync", "Going to set file attributes for remote files.");

            // The count in this status message is read without the attribute lock, so it can
            // differ from the count taken just below.
            SyncStatusInfoList.SaveSyncInformation(_parallelFileUploader.Profile, SyncStatusCode.RemoteFileAttributesWillBeSet, _parallelFileUploader.Profile.RequestState.StatusInfo, StatusType.BatchStatus, string.Format("{0} file attributes will be uploaded in the current batch.", _parallelFileUploader.RemoteFileAttributeSetLookUp.Count), string.Empty);
            int count = 0;

            lock (_parallelFileUploader.RemoteFileAttributeSetLookUpSyncLock)
            {
                count = _parallelFileUploader.RemoteFileAttributeSetLookUp.Count;
            }

            DebugWriter.WriteLine("filesync", string.Format("{0} Attributes will be set for remote files.", count));

            // Exactly 250 entries still make a single call; 251 or more go through DataPartitioner
            // with a partition size of 250.
            if (count <= 250)
            {
                DebugWriter.WriteLine("filesync", "Single call.");
                // Names are built before the lock below is taken, because this helper takes the
                // attribute lock itself. Its list follows the lookup's enumeration order, and so
                // do Keys and Values, so their positions match only if the lookup is not changed
                // between the two reads.
                List<string> fileNames = GetRealFileNamesUsingAttributeLookUp(changeDataRetriever.Profile);

                lock (_parallelFileUploader.RemoteFileAttributeSetLookUpSyncLock)
                {
                    // Keys and Values are copied into new lists before the callback receives them.
                    // Holding the lock for the whole call stops other threads from changing the
                    // lookup while the callback runs.
                    _parallelFileUploader.ProviderState.SetFileAttributesForRemoteFilesAction(new List<string>(_parallelFileUploader.RemoteFileAttributeSetLookUp.Keys), new List<SyncedFileAttributes>(_parallelFileUploader.RemoteFileAttributeSetLookUp.Values), fileNames);
                }

            }
            else
            {
                List<List<KeyValuePair<string, SyncedFileAttributes>>> list = null;
                
                lock (_parallelFileUploader.RemoteFileAttributeSetLookUpSyncLock)
                {
                    // Partitioning happens under the lock so the chunks come from one consistent
                    // view of the lookup; after this point the chunks, not the lookup, are read.
                    list = DataPartitioner.PartitionBy(250, _parallelFileUploader.RemoteFileAttributeSetLookUp);
                }

                if (CommonConfig.UploadFileStreamsInParallel())
                {
                    DebugWriter.WriteLine("filesync", "Going to set attributes for remote files in parallel.");

                    // Name lookups for different chunks can overlap across threads, but the
                    // callback runs under the attribute lock, so only one chunk is sent at a time.
                    ForLoopParallelizer.ExecuteInParallel(list, delegate(List<KeyValuePair<string, SyncedFileAttributes>> items)
                    {
                        List<string> fileNames = GetRealFileNames(changeDataRetriever.Profile, items);

                        lock (_parallelFileUploader.RemoteFileAttributeSetLookUpSyncLock)
                        {
                            // Keys and values are projected from the same items list that produced
                            // fileNames, so index i in all three lists refers to the same file.
                            _parallelFileUploader.ProviderState.SetFileAttributesForRemoteFilesAction(items.Select(p => p.Key).ToList(), items.Select(p => p.Value).ToList(), fileNames);
                        }

                    });
                }
                else
                {
                    DebugWriter.WriteLine("filesync", "Going to set attributes for remote files in sequence.");

                    foreach (List<KeyValuePair<string, SyncedFileAttributes>> items in list)
                    {
                        List<string> fileNames = GetRealFileNames(changeDataRetriever.Profile, items);

                        // Unlike the parallel branch, this call runs without the attribute lock;
                        // the chunk lists were already copied out of the lookup.
                        _parallelFileUploader.ProviderState.SetFileAttributesForRemoteFilesAction(items.Select(p => p.Key).ToList(), items.Select(p => p.Value).ToList(), fileNames);
                    }
                }                
            }

            DebugWriter.WriteLine("filesync", "Finished setting hash codes for remote files.");
        }

        /// <summary>
        /// Mirrors the attribute path step for step, but uses the hash lookup, its lock and the
        /// hash setter callback.
        /// </summary>
        private void SetHashCodesForRemoteFiles(BaseCachedChangeDataRetriever changeDataRetriever)
        {
            DebugWriter.WriteLine("filesync", "Going to set hash codes for remote files.");

            // As in the attribute path, the count in this message is read without the hash lock.
            SyncStatusInfoList.SaveSyncInformation(_parallelFileUploader.Profile, SyncStatusCode.HashCodesWillBeSet, _parallelFileUploader.Profile.RequestState.StatusInfo, StatusType.BatchStatus, string.Format("{0} file hashes will be uploaded in the current batch.", _parallelFileUploader.RemoteHashCodeSetLookUp.Count), string.Empty);

            int count = 0;
            lock (_parallelFileUploader.RemoteHashCodeSetLookUpSyncLock)
            {
                count = _parallelFileUploader.RemoteHashCodeSetLookUp.Count;
            }

            DebugWriter.WriteLine("filesync", string.Format("{0} hash codes will be set for remote files.", count));

            if (count <= 250)
            {
                DebugWriter.WriteLine("filesync", "Single call.");
                // Built before the hash lock is taken, because the helper takes that lock itself;
                // the names follow the same enumeration order as Keys and Values below.
                List<string> fileNames = GetRealFileNamesUsingHashLookUp(changeDataRetriever.Profile);
                

                lock (_parallelFileUploader.RemoteHashCodeSetLookUpSyncLock)
                {
                    // Apply hash code.
                    _parallelFileUploader.ProviderState.SetHashCodesForRemoteFilesAction(new List<string>(_parallelFileUploader.RemoteHashCodeSetLookUp.Keys), new List<FileHashCode>(_parallelFileUploader.RemoteHashCodeSetLookUp.Values), fileNames);
                }
            }
            else
            {
                List<List<KeyValuePair<string, FileHashCode>>> list = null;
                
                lock (_parallelFileUploader.RemoteHashCodeSetLookUpSyncLock)
                {
                    // Partitioned under the hash lock so every chunk comes from the same view of
                    // the hash lookup.
                    list = DataPartitioner.PartitionBy(250, _parallelFileUploader.RemoteHashCodeSetLookUp);
                }

                if (CommonConfig.UploadFileStreamsInParallel())
                {
                    DebugWriter.WriteLine("filesync", "Going to set hash codes for remote files in parallel.");

                    // Each chunk resolves its names on its own, and the setter calls are
                    // serialized by the hash lock.
                    ForLoopParallelizer.ExecuteInParallel(list, delegate(List<KeyValuePair<string, FileHashCode>> items)
                    {
                        List<string> fileNames = GetRealFileNames(changeDataRetriever.Profile, items);

                        lock (_parallelFileUploader.RemoteHashCodeSetLookUpSyncLock)
                        {
                            // Apply hash code.
                            _parallelFileUploader.ProviderState.SetHashCodesForRemoteFilesAction(items.Select(p => p.Key).ToList(), items.Select(p => p.Value).ToList(), fileNames);
                        }
                    });
                }
                else
                {
                    DebugWriter.WriteLine("filesync", "Going to set hash codes for remote files in sequence.");

                    foreach (List<KeyValuePair<string, FileHashCode>> items in list)
                    {
                        List<string> fileNames = GetRealFileNames(changeDataRetriever.Profile, items);
                        
                        // Apply hash code.
                        _parallelFileUploader.ProviderState.SetHashCodesForRemoteFilesAction(items.Select(p => p.Key).ToList(), items.Select(p => p.Value).ToList(), fileNames);
                    }
                }                
            }

            DebugWriter.WriteLine("filesync", "Finished setting hash codes for remote files.");
        }

        /// <summary>
        /// Maps each entry's key to its real name in the same order as items. With a profile, the
        /// name is converted by FilePathAdjuster.ToRemoteFilePath; with a null profile, the stored
        /// name is lower-cased instead.
        /// </summary>
        private List<string> GetRealFileNames(ISyncProfileActions profile, List<KeyValuePair<string, FileHashCode>> items)
        {
            List<string> fileNames = new List<string>();
            foreach (KeyValuePair<string, FileHashCode> kvp in items)
            {
                // The real-name lock is taken once per item rather than once per chunk, so
                // parallel chunks can interleave their lookups.
                lock (_parallelFileUploader.RemoteFileRealNameLookUpSyncLock)
                {
                    if (profile != null)
                    {
                        fileNames.Add(FilePathAdjuster.ToRemoteFilePath(_parallelFileUploader.RemoteFileRealNameLookUp[kvp.Key], profile));
                    }
                    else
                    {
                        fileNames.Add(_parallelFileUploader.RemoteFileRealNameLookUp[kvp.Key].ToLower());
                    }
                }
            }
            return fileNames;
        }

        /// <summary>
        /// Same mapping as the hash overload, for attribute entries; the two must keep the same
        /// profile and lower-casing rules so both paths send matching names.
        /// </summary>
        private List<string> GetRealFileNames(ISyncProfileActions profile, List<KeyValuePair<string, SyncedFileAttributes>> items)
        {
            List<string> fileNames = new List<string>();
            foreach (KeyValuePair<string, SyncedFileAttributes> kvp in items)
            {
                lock (_parallelFileUploader.RemoteFileRealNameLookUpSyncLock)
                {
                    if (profile != null)
                    {
                        fileNames.Add(FilePathAdjuster.ToRemoteFilePath(_parallelFileUploader.RemoteFileRealNameLookUp[kvp.Key], profile));
                    }
                    else
                    {
                        fileNames.Add(_parallelFileUploader.RemoteFileRealNameLookUp[kvp.Key].ToLower());
                    }
                }
            }
            return fileNames;
        }

        /// <summary>
        /// Holds the hash lock for the whole enumeration and takes the real-name lock inside it.
        /// These two locks are always taken in that order here, and keeping that order avoids
        /// deadlock with other code that takes both.
        /// </summary>
        private List<string> GetRealFileNamesUsingHashLookUp(ISyncProfileActions profile)
        {
            List<string> fileNames = new List<string>();

            lock (_parallelFileUploader.RemoteHashCodeSetLookUpSyncLock)
            {
                foreach (KeyValuePair<string, FileHashCode> kvp in _parallelFileUploader.RemoteHashCodeSetLookUp)
                {
                    // Get the real file name.
                    lock (_parallelFileUploader.RemoteFileRealNameLookUpSyncLock)
                    {
                        if (profile != null)
                        {
                            fileNames.Add(FilePathAdjuster.ToRemoteFilePath(_parallelFileUploader.RemoteFileRealNameLookUp[kvp.Key], profile));
                        }
                        else
                        {
                            fileNames.Add(_parallelFileUploader.RemoteFileRealNameLookUp[kvp.Key].ToLower());
                        }
                    }
                }
            }
            return fileNames;
        }

        /// <summary>
        /// Same as the hash-lookup version, for the attribute lookup: the attribute lock is held
        /// outside and the real-name lock is taken inside.
        /// </summary>
        private List<string> GetRealFileNamesUsingAttributeLookUp(ISyncProfileActions profile)
        {
            List<string> fileNames = new List<string>();

            lock (_parallelFileUploader.RemoteFileAttributeSetLookUpSyncLock)
            {
                foreach (KeyValuePair<string, SyncedFileAttributes> kvp in _parallelFileUploader.RemoteFileAttributeSetLookUp)
                {
                    // Get the real file name.
                    lock (_parallelFileUploader.RemoteFileRealNameLookUpSyncLock)
                    {
                        if (profile != null)
                        {
                            fileNames.Add(FilePathAdjuster.ToRemoteFilePath(_parallelFileUploader.RemoteFileRealNameLookUp[kvp.Key], profile));
                        }
                        else
                        {
                            fileNames.Add(_parallelFileUploader.RemoteFileRealNameLookUp[kvp.Key].ToLower());
                        }
                    }
                }
            }

            return fileNames;
        }
        #endregion        
    }
}
