using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.CoreService
{
	/// <summary>
    /// A storage container for database sync statistics.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DatabaseSyncStatistics
    {
        /// <summary>
        /// Local row version at the beginning of an api sync operation.
        /// </summary>
        [DataMember]
        public long? LocalStartingRowVersion { get; internal set; }

        /// <summary>
        /// Local row version at the end of an api sync operation.
        /// </summary>
        [DataMember]
        public long? LocalEndingRowVersion { get; internal set; }


        /// <summary>
        /// Remote row version at the beginning of an api sync operation.
        /// </summary>
        [DataMember]
        public long? RemoteStartingRowVersion { get; internal set; }

        /// <summary>
        /// Remote row version at the end of an api sync operation.
        /// </summary>
        [DataMember]
        public long? RemoteEndingRowVersion { get; internal set; }
    }
}
