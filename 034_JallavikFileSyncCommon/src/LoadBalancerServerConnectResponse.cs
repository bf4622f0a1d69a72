namespace Jallavik.FileSync.Common
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// Contains information about auto/manual loadbalancing operation.
    /// 
    /// Auto loadbalancing is where FileWatcher instance detects changes in a folder and then it tries connecting back to each server specified of in the ESync profile
    /// which has these 2 folders sync'd to (this one sends it and other server receives it)
    /// 
    /// Manual loadbalancing is where the user triggers a sync manually
    /// 
    /// When this object transports back over a start loadbalancing request, this object returns back
    /// information about which servers respond were alive and which ones did not.
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class LoadBalancerServerConnectResponse
    {
        /// <summary>
        /// Both lists start empty, so a reply that reached no server still shows two empty lists
        /// rather than nulls.
        /// </summary>
        public LoadBalancerServerConnectResponse()
        {
            RespondingServers = new List<string>();
            NonRespondingServers = new List<string>();
        }

        /// <summary>
        /// Plain backing fields; the setters accept null, which replaces the lists made in the
        /// constructor.
        /// </summary>
        private List<string> _responding;
        private List<string> _nonResponding;

        /// <summary>
        /// Contains list of server names which responded to this load balancer request
        /// </summary>
        [DataMember]
        public List<string> RespondingServers 
        {
            get { return _responding; }
            set { _responding = value; }
        }
        /// <summary>
        /// Contains list of server names which did NOT respond to this load balancer request
        /// </summary>
        [DataMember]
        public List<string> NonRespondingServers 
        {
            get { return _nonResponding; }
            set { _nonResponding = value; }
        }

    }
}
