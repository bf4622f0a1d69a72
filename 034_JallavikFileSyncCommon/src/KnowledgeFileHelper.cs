/*
 * Builds the names of the files that hold sync knowledge. The knowledge file name depends only on
 * a replica GUID. The id file name comes from a hash of the profile's endpoints, hash-mode
 * setting, file filter and direction. That hash and the unhashed criteria go to the persisted file
 * sync knowledge state, which returns the name. The state is saved afterwards whether or not the
 * lookup succeeds.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Runtime.Serialization;
    using System.Text;
    using Jallavik.Sync.Framework;

    public static class KnowledgeFileHelper
    {
        public static string GetKnowledgeFileName(Guid replicaId)
        {
            // The "D" format gives the 36-character hyphenated GUID, and the invariant culture
            // keeps it the same on every machine, so one replica always maps to one name.
            string fileName = "knowledge_" + replicaId.ToString("D", CultureInfo.InvariantCulture) + ".metadata";
            DebugWriter.WriteLine("filesync", "The knowledge file name is: " + fileName, 1, 23);
            return fileName;
        }

        public static string GetIdFileName(string localRootFolderPath, string remoteRootFolderPath, ISyncProfile profile)
        {
            string localServerName = profile.SourceServerName;
            string remoteServerName = profile.RemoteServerName;
            List<string> includedFiles = null;
            // Only feeds the debug log line; the hash uses the list entries themselves.
            StringBuilder includedFilesString = new StringBuilder();
            SyncDirection direction = profile.SyncDirection;
            ConflictResolution defaultConflictResolutionPolicy = profile.ConflictResolutionPolicy;

            try
            {
                if (profile.ScopeFilter != null && profile.ScopeFilter.FileNameIncludes != null)
                {
                    includedFiles = profile.ScopeFilter.FileNameIncludes;
                    for (int i = 0; i < includedFiles.Count; i++)
                    {
                        if (i == 0)
                        {
                            includedFilesString.Append(includedFiles[i]);
                        }
                        else
                        {
                            includedFilesString.Append(", " + includedFiles[i]);
                        }
                    }
                }

                DebugWriter.WriteLine("filesync", string.Format("Items considered for hashing: localRootFolderPath={0}, remoteRootFolderPath={1}, localServerName={2}, remoteServerName={3}, SyncDirection={4} (only used if files are selected), includedFiles={5}, FileSyncHashModeEnabled={6}", localRootFolderPath, remoteRootFolderPath, localServerName, remoteServerName, direction, includedFilesString, CommonConfig.EnableFileSyncHashMode()), 1, 62);

                IdFileNameCriteria idFileNameCriteria = new IdFileNameCriteria
                {
                    LocalRootFolderPath = localRootFolderPath,
                    RemoteRootFolderPath = remoteRootFolderPath,
                    LocalServerName = localServerName,
                    RemoteServerName = remoteServerName,
                    FileSyncHashModeEnabled = CommonConfig.EnableFileSyncHashMode()
                };

                // The order of entries is part of the hash input: local path, remote path, local
                // server, remote server, hash-mode flag as "True" or "False", any included file
                // names in filter order, then the sync direction, which is always appended.
                // Reordering or adding an entry gives a different hash, and so a different id file
                // name, for an unchanged profile.
                List<string> listOfStringsToBeHashed = new List<string> { localRootFolderPath, remoteRootFolderPath, localServerName, remoteServerName, CommonConfig.EnableFileSyncHashMode().ToString() };

                if (includedFiles != null && includedFiles.Count > 0)
                {
                    listOfStringsToBeHashed.AddRange(includedFiles);
                }
                listOfStringsToBeHashed.Add(direction.ToString());

                string idFileName = PersistentEwsState.FileSyncKnowledgeState.GetIdFileName(HashGenerator.GenerateXXHashString(listOfStringsToBeHashed), idFileNameCriteria);

                return idFileName;

            }
            finally
            {
                // Runs in finally so the knowledge state is persisted even if building the name
                // throws.
                PersistentEwsState.SaveFileSyncKnowledgeState();
            }
        }

    }

    /// <summary>
    /// Plain copies of the values that feed the id file hash, marked for both binary and data
    /// contract serialization.
    /// </summary>
    [Serializable]
    [DataContract]
    public class IdFileNameCriteria
    {
        [DataMember]
        public string LocalRootFolderPath { get; set; }
        [DataMember]
        public string RemoteRootFolderPath { get; set; }
        [DataMember]
        public string LocalServerName { get; set; }
        [DataMember]
        public string RemoteServerName { get; set; }
        [DataMember]
        public bool? FileSyncHashModeEnabled { get; set; }
    }
 }
