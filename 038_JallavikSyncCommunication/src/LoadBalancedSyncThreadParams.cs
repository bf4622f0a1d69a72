using System;
using System.Runtime.Serialization;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    /// <summary>LoadBalancedSyncThreadParams used to pass load balanced sync data to service thread.  </summary>
    [DataContract]
    [Serializable]
    public class LoadBalancedSyncThreadParams
    {
        /// <summary>
        /// remoteServerInstanceGuid
        /// </summary>
        [DataMember]
        public string Server
        {
            // Holds the remote server instance identifier as a string. It is serialized as a
            // DataMember for WCF transfer.
            get;
            set;
        }
        /// <summary>
        /// LoadBalancerParameters
        /// </summary>
        [DataMember]
        public LoadBalancerParameters Parameters
        {
            // The load balancer parameters sent with the server to the sync thread. They are
            // serialized with the object.
            get;
            set;
        }
    }
}
