/*
 * Identifies a running esync by the two sites' physical paths and connection strings, copied from
 * a SyncProfileActions, plus the profile itself, the sync type and the thread that built it.
 * IsEqualTo decides whether two identifiers cover the same pair of sites and accepts either
 * direction, so a sync from A to B matches one from B to A. The thread handle is kept only in
 * memory and is not carried through serialization.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Threading;
using System.Xml.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Serializable]
    public class UniqueESyncIdentifier
    {
        /// <summary>
        /// Not marked DataMember and marked NonSerialized, so a deserialized copy, or one made by
        /// the parameterless constructor, returns null from GetSyncThreadHandle.
        /// </summary>
        [NonSerialized]
        private Thread _syncThreadHandle;

        public UniqueESyncIdentifier()
        {
        }

        /// <summary>
        /// profile must be non-null; the identifier keeps a reference to it plus its path and
        /// connection string values as read now, so later profile changes show through Profile but
        /// not in these fields.
        /// </summary>
        public UniqueESyncIdentifier(SyncProfileActions profile, ESyncType method)
        {
            this.LocalSitePhysicalPath = profile.SitePath;
            this.RemoteSitePhysicalPath = profile.RemoteSitePath;
            this.LocalSiteConnectionString = profile.LocalSiteConnString;
            this.RemoteSiteConnectionString = profile.RemoteSiteConnString;
            this.Profile = profile;

            this.MethodInvoked = method;
            // Records whichever thread runs this constructor; GetSyncThreadHandle hands it back
            // later.
            this._syncThreadHandle = Thread.CurrentThread;
        }
        
        public bool IsEqualTo(UniqueESyncIdentifier identifier)
        {
            if (identifier == null)
            {
                DebugWriter.WriteLine(WriterCategories.Join(new string[] { "esync", "warning" }), "identifier is NULL");
                return false;
            }

            // Equal non-null RequestIds on both profiles decide equality at once, skipping the
            // Azure, path and connection string checks; different or missing ids fall through to
            // them.
            if (this.Profile != null && identifier.Profile != null)
            {
                if (this.Profile.RequestId != null)
                {
                    if (identifier.Profile.RequestId != null && this.Profile.RequestId == identifier.Profile.RequestId)
                    {
                        return true;
                    }
                }
            }

            // When both profiles are present, an Azure request never equals a non-Azure one.
            if (this.Profile != null && identifier.Profile != null && this.Profile.IsAzureESyncRequest() != identifier.Profile.IsAzureESyncRequest())
            {
                DebugWriter.WriteLine(WriterCategories.Join(new string[] { "esync", "warning" }), "One is Azure request, other is not.");
                return false;
            }

            // Paths are compared case-insensitively in either orientation: the other identifier's
            // local path may equal this local or remote path, and likewise its remote path. E.g.
            // this local A, remote B matches other local B, remote A. Each side is checked on its
            // own, so other local A, remote A also passes.
            if (this.Profile != null && identifier.Profile != null && (!this.Profile.IsAzureESyncRequest() && !identifier.Profile.IsAzureESyncRequest()))
            {
                // do not compare physical paths for Azure requests

                if (
                    string.Compare(this.LocalSitePhysicalPath, identifier.LocalSitePhysicalPath, true) != 0 &&
                    string.Compare(this.RemoteSitePhysicalPath, identifier.LocalSitePhysicalPath, true) != 0)
                {
                    DebugWriter.WriteLine(WriterCategories.Join(new string[] { "esync", "warning" }), string.Format("LocalSitePhysicalPath ({0}) does not match. ({1}, {2})", identifier.LocalSitePhysicalPath, LocalSitePhysicalPath, RemoteSitePhysicalPath));
                    return false;
                }

                if (
                    string.Compare(this.RemoteSitePhysicalPath, identifier.RemoteSitePhysicalPath, true) != 0 &&
                    string.Compare(this.LocalSitePhysicalPath, identifier.RemoteSitePhysicalPath, true) != 0)
                {
                    DebugWriter.WriteLine(WriterCategories.Join(new string[] { "esync", "warning" }), string.Format("RemoteSitePhysicalPath ({0}) does not match. ({1}, {2})", identifier.RemoteSitePhysicalPath, RemoteSitePhysicalPath, LocalSitePhysicalPath));
                    return false;
                }
            }

            // Connection strings are checked outside the non-Azure block, so they apply to Azure
            // requests and to identifiers without a Profile too, with the same either-orientation
            // rule through ConnStringHelper.AreEqual.
            if (
                    !ConnStringHelper.AreEqual(this.LocalSiteConnectionString, identifier.LocalSiteConnectionString) &&
                    !ConnStringHelper.AreEqual(this.RemoteSiteConnectionString, identifier.LocalSiteConnectionString))
                {
                    DebugWriter.WriteLine(WriterCategories.Join(new string[] { "esync", "warning" }), string.Format("LocalSiteConnectionString ({0}) does not match. ({1}, {2})", identifier.LocalSiteConnectionString, LocalSiteConnectionString, RemoteSiteConnectionString));
                    return false;
                }

                if (
                    !ConnStringHelper.AreEqual(this.RemoteSiteConnectionString, identifier.RemoteSiteConnectionString) &&
                    !ConnStringHelper.AreEqual(this.LocalSiteConnectionString, identifier.RemoteSiteConnectionString))
                {
                    DebugWriter.WriteLine(WriterCategories.Join(new string[] { "esync", "warning" }), string.Format("RemoteSiteConnectionString ({0}) does not match. ({1}, {2})", identifier.RemoteSiteConnectionString, RemoteSiteConnectionString, LocalSiteConnectionString));
                    return false;
                }

            // Reached when no compared pair failed; MethodInvoked and FoldersToSync play no part
            // in equality.
            return true;
        }

        public Thread GetSyncThreadHandle()
        {
            return this._syncThreadHandle;
        }

        #region Serialized members

        [DataMember]
        public SyncProfileActions Profile { get; set; }
        
        /// <summary>
        /// Store the method in this identifier so we know what function is already running.
        /// </summary>
        [DataMember]
        public ESyncType MethodInvoked { get; set; }
                
        [DataMember]
        public string LocalSitePhysicalPath { get; set; }

        [DataMember]
        public string RemoteSitePhysicalPath { get; set; }

        [DataMember]
        public string LocalSiteConnectionString { get; set; }

        [DataMember]
        public string RemoteSiteConnectionString { get; set; }

        /// <summary>
        /// Neither constructor sets this, so it stays null unless a caller or deserialization
        /// assigns it.
        /// </summary>
        [DataMember]
        public List<FolderToSync> FoldersToSync { get; set; }

        #endregion
    }
}
