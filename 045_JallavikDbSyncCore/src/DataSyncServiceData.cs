using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Microsoft.Synchronization.Data;

namespace Jallavik.DbSync.Core
{
    /// <summary>The detail of a fault the data sync service sends back.</summary>
    [DataContract]
    public class DataSyncFaultException
    {
        public DataSyncFaultException(string message)
        {
            this.Message = message;
        }

        [DataMember]
        public string Message { get; set; }
    }

    /// <summary>
    /// An event the service's provider raised during a call, kept until the client asks for the
    /// session statistics (the service has no channel back to the client).
    /// </summary>
    [Serializable]
    [DataContract]
    public class SessionEventMessage
    {
        [DataMember]
        public SessionEvents Event { get; set; }

        [DataMember]
        public DbSyncContext Context { get; set; }
    }

    /// <summary>
    /// What the service's side of a sync session did since the client last asked: changes applied
    /// and failed, the events raised, and the error that stopped a one-way call.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DataSyncSessionStatistics
    {
        public DataSyncSessionStatistics()
        {
            this.Events = new List<SessionEventMessage>();
        }

        [DataMember]
        public uint ChangesApplied { get; set; }

        [DataMember]
        public uint ChangesFailed { get; set; }

        [DataMember]
        public List<SessionEventMessage> Events { get; set; }

        [DataMember]
        public string Error { get; set; }
    }
}
