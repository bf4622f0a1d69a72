/*
 * Flags for the kind of sync request: load balance, scheduled, initial or preview. Each is a
 * nullable data member with an internal setter and stays null until set.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class RequestDetails
    {
        [DataMember]
        public bool? IsLoadBalanceRequest { get; internal set; }

        [DataMember]
        public bool? IsScheduledSyncRequest { get; internal set; }

        [DataMember]
        public bool? IsInitialSyncRequest { get; internal set; }

        /// <summary>
        /// Is this sync request a sync preview request.
        /// </summary>
        [DataMember]
        public bool? IsSyncPreviewRequest { get; internal set; }
    }
}
