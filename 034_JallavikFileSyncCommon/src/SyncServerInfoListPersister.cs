/*
 * Writes a SyncServerInfoList to disk as an XML document with one SyncServerInfo element per
 * entry. Flag and number fields such as IsSyncRunning, Migrated, MaxId, ServerNumber,
 * IsMultisiteStaged and AmIUpdated become attributes. Identifiers, URLs, names, tokens, connection
 * info, site paths and addresses become child elements. One overload builds the file name from a
 * site path, and the other takes a full file path. Both build the whole XML tree first, then
 * replace the file's contents while holding a single static lock, so writes from this class within
 * one process never interleave.
 */
using System;
using System.IO;

using System.Xml.Serialization;
using System.Linq;
using System.Xml.Linq;

using Jallavik.ASM.AssetConfig.Utilities;


namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Gateway through which runtime updates to SyncedServerInfoList are saved and retrieved 
    /// There will be only one method defined which synchronizes the file access
    /// through a single StreamWriter or reader -- I've explicitly taken this approach 
    /// to prevent file read/write conflicts.
    /// </summary>
    public static class SyncServerInfoListPersister
    {

        /// <summary>
        /// Both Save overloads share this lock, so a save to the site-derived file and a save to an
        /// explicit path still run one at a time, even when the paths differ.
        /// </summary>
        [NonSerialized]
        private static readonly object syncServerLock = new object();

        public static void Save(string sitePath, SyncServerInfoList saved)
        {
            // The target path is built by SyncStatusInfoList.MakeFilepath from the site path and
            // the fixed name "ServerInfo85".
            var fileName = SyncStatusInfoList.MakeFilepath(sitePath, "ServerInfo85");
            DebugWriter.WriteLine("serverinfo", String.Format("Saving to xmlFile={0}", fileName));

            // The XElement constructor reads the projected sequence immediately, so saved is
            // enumerated here, before the lock is taken. XAttribute items become attributes of
            // SyncServerInfo and XElement items become its children, in the order given. A null
            // saved makes Select throw ArgumentNullException.
            var xe = new XElement("SyncServerInfoList", saved.Select(p => new XElement("SyncServerInfo", new XAttribute("IsSyncRunning", p.IsSyncRunning),
                                                                                                          new XElement("ServerId", p.ServerId),
                                                                                                          new XElement("ServerUrl", p.ServerUrl),
                                                                                                          new XElement("RemoteServerUrl", p.RemoteServerUrl),
                                                                                                          new XAttribute("Migrated", p.Migrated),
                                                                                                          new XElement("RemoteServerName", p.RemoteServerName),
                                                                                                          new XElement("RelationshipToken", p.RelationshipToken),
                                                                                                          new XAttribute("MaxId", p.MaxId),
                                                                                                          new XAttribute("ServerNumber", p.ServerNumber),
                                                                                                          new XAttribute("IsMultisiteStaged", p.IsMultisiteStaged),
                                                                                                          new XElement("ConnectionInfo", p.ConnectionInfo),
                                                                                                          new XElement("SitePath", p.SitePath),
                                                                                                          new XAttribute("AmIUpdated", p.AmIUpdated),
                                                                                                          new XElement("SiteAddress", p.SiteAddress),
                                                                                                          new XElement("RemoteSiteAddress", p.RemoteSiteAddress),
                                                                                                          new XElement("RemoteConnectionInfo", p.RemoteConnectionInfo))));
              
            lock (syncServerLock)
            {
                FileUtils.TryOpen(fileName);
                // FileMode.Create truncates an existing file or creates a new one, so the previous
                // list is fully replaced rather than appended to. FileShare.Read lets other
                // handles read the file during the write but keeps other writers from opening it.
                using (FileStream writer = System.IO.File.Open(fileName, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Read))
                {
                    TextWriter textWriter = new StreamWriter(writer);

                    xe.Save(textWriter);
                    // Flush pushes the StreamWriter's buffered text into the FileStream. Close
                    // then also closes that stream, which the using block disposes once more.
                    textWriter.Flush();
                    textWriter.Close();
                }
            }
        }

        /// <summary>
        /// Produces the same output as the other overload but writes it to the caller's filePath as
        /// given. saveInvalid only appears in the debug log and does not change what is saved.
        /// </summary>
        public static void Save(string filePath, Boolean saveInvalid, SyncServerInfoList saved)
        {
            DebugWriter.WriteLine("serverinfo", String.Format("Saving to filePath={0}, saveInvalid={1}", filePath, saveInvalid));

            var fileName = filePath;

            // Builds the same element layout as the other overload. The two projections are
            // separate, so a change to one does not reach the other.
            var xe = new XElement("SyncServerInfoList", saved.Select(p => new XElement("SyncServerInfo", new XAttribute("IsSyncRunning", p.IsSyncRunning),
                                                                                                          new XElement("ServerId", p.ServerId),
                                                                                                          new XElement("ServerUrl", p.ServerUrl),
                                                                                                          new XElement("RemoteServerUrl", p.RemoteServerUrl),
                                                                                                          new XAttribute("Migrated", p.Migrated),
                                                                                                          new XElement("RemoteServerName", p.RemoteServerName),
                                                                                                          new XElement("RelationshipToken", p.RelationshipToken),
                                                                                                          new XAttribute("MaxId", p.MaxId),
                                                                                                          new XAttribute("ServerNumber", p.ServerNumber),
                                                                                                          new XAttribute("IsMultisiteStaged", p.IsMultisiteStaged),
                                                                                                          new XElement("ConnectionInfo", p.ConnectionInfo),
                                                                                                          new XElement("SitePath", p.SitePath),
                                                                                                          new XAttribute("AmIUpdated", p.AmIUpdated),
                                                                                                          new XElement("SiteAddress", p.SiteAddress),
                                                                                                          new XElement("RemoteSiteAddress", p.RemoteSiteAddress),
                                                                                                          new XElement("RemoteConnectionInfo", p.RemoteConnectionInfo))));
            // The lock covers only opening and writing the file, so another call can build its XML
            // tree while this one writes.
            lock (syncServerLock)
            {
                FileUtils.TryOpen(fileName);
                using (FileStream writer = System.IO.File.Open(fileName, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Read))
                {
                    TextWriter textWriter = new StreamWriter(writer);

                    xe.Save(textWriter);
                    textWriter.Flush();
                    textWriter.Close();
                }
            }
            
        }
    }

}
