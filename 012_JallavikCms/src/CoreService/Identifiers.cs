/*
 * Ids that tie a sync run to its local and remote profiles, its user and a multisite folder. All
 * setters are internal except UserTimeZone, which any caller may set.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class Identifiers
    {
        [DataMember]
        public long? ProfileId { get; internal set; }

        [DataMember]
        public long? RemoteProfileId { get; internal set; }

        [DataMember]
        public string SyncId { get; internal set; }

        [DataMember]
        public long? UserId { get; internal set; }

        [DataMember]
        public string UserTimeZone { get; set; }

        [DataMember]
        public long? ParentMultiSiteFolderId { get; internal set; }
    }
}
