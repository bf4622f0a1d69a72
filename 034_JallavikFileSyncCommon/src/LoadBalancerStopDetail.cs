namespace Jallavik.FileSync.Common
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// Container which serve 2 purposes
    /// 
    /// (A) To transport over which load balancer profiles to turn off or on for this client instance
    /// (B) To transport back to origin of call a list of errors done by target instances on requested operation
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class LoadBalancerStopDetail
    {

        /// <summary>
        /// Profiles starts as an empty list, not null, so a default instance does not mean "stop
        /// all profiles" as the Profiles comment describes; that takes setting Profiles to null
        /// explicitly.
        /// </summary>
        public LoadBalancerStopDetail()
        {
            Profiles = new List<LoadBalancingProfile>();
            ProfilesIncludeNull = false;
        }


        /// <summary>
        /// Client name which issued request to stop load balancing (used to be 
        /// so people don't wonder who stopped it)
        /// </summary>
        [DataMember]
        public string ClientName { get; set; }


        /// <summary>
        /// Set to false by the constructor.
        /// </summary>
        [DataMember]
        public System.Nullable<bool> ProfilesIncludeNull { get; set; }

        /// <summary>
        /// List of profiles to route start/stop load balancer operation (null means to stop all profiles)
        /// </summary>
        [DataMember]
        public List<LoadBalancingProfile> Profiles { get; set; }

    }
}
