using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Serialization;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [DataContract]
    public sealed class DataSyncRequest : SyncSessionParam
    {
        #region Public Interface

        /// <summary>
        /// Read-only and backed by a field that no code in this class assigns, so the value comes
        /// only from deserialization.
        /// </summary>
        [DataMember]
        public BasicSyncProfile SyncProfile
        {
            get
            {
                return _profile;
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
        /// Scope names as strings, unlike the SyncDBScope objects on
        /// CreateDataSyncRequestParameters; may be null, since no constructor sets it.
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
