/*
 * Serializable data contract listing what stops a sync; the constructor starts the list empty, so
 * a newly built response reports no impediments rather than null.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using static Jallavik.FileSync.Common.ContentOrFolderSync;

namespace Jallavik.Cms.Sync.Client
{
    [Serializable]
    [DataContract]
    public class CanSyncResponse
    {
        public CanSyncResponse()
        {
            this.SyncImpediments = new List<ImpedimentDetail>();
        }

        [DataMember]
        public List<ImpedimentDetail> SyncImpediments
        {
            get;
            set;
        }
    }
}
