/*
 * Helpers for file sync setups: persisting and loading replica ids, checking a blob sync request's
 * directories, comparing blob names and mapping directions. Replica ids use two formats that are
 * not interchangeable: GetReplicaId keeps a Guid as one text line, while GetReplicaIdFromFile and
 * its helpers keep a SyncId in BinaryFormatter form read back through ReplicaIdBinder.
 */
using Jallavik.Cloud.Common;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Files;
using System;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;

namespace Jallavik.Cloud.Sync
{
    internal static class SyncHelper
    {
        /// <summary>
        /// Returns the Guid on the file's first line, creating the file with a new id when it is
        /// missing, blank on its first line or holds the empty Guid; text that is not a Guid throws
        /// a FormatException to the caller.
        /// </summary>
        internal static Guid GetReplicaId(string idFilePath)
        {
            try
            {
                Guid replicaId = Guid.Empty;

                if (File.Exists(idFilePath))
                {
                    using (StreamReader streamReader = File.OpenText(idFilePath))
                    {
                        string id = streamReader.ReadLine();
                        if (!String.IsNullOrEmpty(id))
                        {
                            replicaId = new Guid(id);
                        }
                    }
                }

                if (replicaId == Guid.Empty)
                {
                    // OpenOrCreate does not truncate, so any older text beyond the new line stays,
                    // but only the first line is ever read back.
                    using (FileStream t = File.Open(idFilePath, FileMode.OpenOrCreate, FileAccess.ReadWrite))
                    {
                        using (StreamWriter sw = new StreamWriter(t))
                        {
                            replicaId = Guid.NewGuid();
                            sw.WriteLine(replicaId.ToString("D"));
                        }
                    }
                }

                return replicaId;
            }
            catch (Exception)
            {

                throw;
            }
        }

        internal static void ValidateDirectoryPath(BlobSyncRequest azureblobSyncRequest)
        {
            FileHelper.ValidateDirectoryPath(azureblobSyncRequest.MetadataPath);
            FileHelper.ValidateDirectoryPath(azureblobSyncRequest.TempDirectoryPath);
            FileHelper.ValidateDirectoryPath(azureblobSyncRequest.ConflictLosserPath);
        }

        /// <summary>
        /// Collapses each "//" to "/" in both names, then compares ordinally and case-sensitively;
        /// "a//b" versus "a/b" is not a move, and Replace works in one pass, so "a///b" becomes
        /// "a//b".
        /// </summary>
        internal static bool IsMoveOrRename(string oldName, string newName)
        {
            return oldName.Replace("//", "/") != newName.Replace("//", "/");
        }

        /// <summary>
        /// The orchestrator's direction of a blob sync. Up, Down and Sync (the two-way value's
        /// name) are no SyncDirectionOrder members, so each direction is mapped: Up uploads, Down
        /// downloads, two-way does both.
        /// </summary>
        internal static SyncDirectionOrder GetDirectionOrder(BlobSyncDirection direction)
        {
            // Any value other than Up or Down, including undefined values, falls through to
            // UploadAndDownload.
            return direction == BlobSyncDirection.Up ? SyncDirectionOrder.Upload
                : direction == BlobSyncDirection.Down ? SyncDirectionOrder.Download
                : SyncDirectionOrder.UploadAndDownload;
        }
       
        /// <summary>
        /// A missing file gets a fresh SyncId saved before returning, so later runs reuse it; an
        /// existing file is read as is, and a corrupt one throws.
        /// </summary>
        internal static SyncId GetReplicaIdFromFile(string replicaIdFile)
        {
            SyncId replicaId;
            if (File.Exists(replicaIdFile))
            {
                replicaId = ReadReplicaIdFromFile(replicaIdFile);
            }
            else
            {
                //create a new file first
                replicaId = new SyncId(Guid.NewGuid());
                WriteReplicaIdToFile(replicaIdFile, replicaId);
            }

            return replicaId;
        }

        /// <summary>
        /// Write the replica ID to replica Id file
        /// </summary>
        internal static void WriteReplicaIdToFile(string file, SyncId replicaId)
        {
            // FileMode.Create truncates an existing file, so the old id is fully replaced.
            using (FileStream fileStream = new FileStream(file, FileMode.Create))
            {
                BinaryFormatter binaryFormatter = new BinaryFormatter();
                try
                {
                    binaryFormatter.Serialize(fileStream, replicaId);
                }
                catch (System.Runtime.Serialization.SerializationException)
                {

                    throw;
                }
            }
        }

        internal static SyncId ReadReplicaIdFromFile(string file)
        {
            SyncId replicaId;

            // FileMode.Open throws when the file is missing; the binder is set before Deserialize
            // so it vets every type named in the stream.
            using (FileStream fileStream = new FileStream(file, FileMode.Open))
            {
                BinaryFormatter binaryFormatter = new BinaryFormatter();
                binaryFormatter.Binder = new ReplicaIdBinder();
                try
                {
                    replicaId = (SyncId)binaryFormatter.Deserialize(fileStream);
                }
                catch (System.Runtime.Serialization.SerializationException)
                {

                    throw;
                }
            }
            return replicaId;
        }

        /// <summary>
        /// Restricts the types read from a replica id file to those a replica id is made of.
        /// </summary>
        private sealed class ReplicaIdBinder : System.Runtime.Serialization.SerializationBinder
        {
            /// <summary>
            /// Matches by simple assembly name only, ignoring version and key: any type found in
            /// SyncId's assembly is allowed, from the core library only Guid, byte array and
            /// string, and anything else, including a name GetType cannot find, throws a
            /// SerializationException.
            /// </summary>
            public override Type BindToType(string assemblyName, string typeName)
            {
                Assembly syncAssembly = typeof(SyncId).Assembly;
                string simpleName = new AssemblyName(assemblyName).Name;

                if (simpleName == syncAssembly.GetName().Name)
                {
                    Type type = syncAssembly.GetType(typeName, false);
                    if (type != null)
                    {
                        return type;
                    }
                }
                else if (simpleName == typeof(object).Assembly.GetName().Name &&
                    (typeName == typeof(Guid).FullName || typeName == typeof(byte[]).FullName || typeName == typeof(string).FullName))
                {
                    return Type.GetType(typeName);
                }

                throw new System.Runtime.Serialization.SerializationException("Unexpected type in replica id file: " + typeName);
            }
        }

    }
}
