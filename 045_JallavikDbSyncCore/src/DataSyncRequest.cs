/*
 * Carries one sync session's settings as a serializable data contract: the profile, local and
 * remote connection strings, service URL, web URIs, backup flag, user and profile ids, scope names
 * and local site version. Only SyncProfile has an explicit backing field; every other value is an
 * auto-property.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Serialization;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// DataContractSerializer writes only the [DataMember] properties, while [Serializable] lets
    /// field-based serializers write the backing fields.
    /// </summary>
    [Serializable]
    [DataContract]
    public sealed class DataSyncRequest : SyncSessionParam
    {
        #region Public Interface

        /// <summary>
        /// The profile the sync runs for; the sync code sets it, and clears it before sending the
        /// request to a service that only knows BasicSyncProfile.
        /// </summary>
        [DataMember]
        public BasicSyncProfile SyncProfile
        {
            get
            {
                return _profile;
            }
            set
            {
                _profile = value;
            }
        }

        [DataMember]
        public string LocalConnectionString { get; set; }

        [DataMember]
        public string RemoteConnectionString { get; set; }

        [DataMember]
        public string RemoteServiceUrl { get; set; }

        [DataMember]
        public string LocalWebUri { get; set; }

        [DataMember]
        public string RemoteWebUri { get; set; }

        [DataMember]
        public bool Backup { get; set; }

        [DataMember]
        public long UserId { get; set; }

        [DataMember]
        public long ProfileId { get; set; }

        /// <summary>
        /// No constructor sets this, so it stays null until a caller assigns a list.
        /// </summary>
        [DataMember]
        public List<string> SyncScopes { get; set; }

        [DataMember]
        public CmsVersion LocalSiteVersion { get; set; }

        #endregion

        #region Private Fields

        private BasicSyncProfile _profile;

        #endregion
    }
}
