namespace Jallavik.FileSync.Common
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Helps keep track of all entities being sent from another server during a loadbalancer op
    /// </summary>
    [Serializable]
    [DataContract]
    public class EntityBeingSentViaLoadBalancerSync
    {
        /// <summary>
        /// TimeCreated starts at the current UTC time; a deserialized copy carries the sender's
        /// value instead, because DataContract serialization does not run this constructor.
        /// </summary>
        public EntityBeingSentViaLoadBalancerSync()
        {
            // Stored as UTC, so compare it only with other UTC times.
            this.TimeCreated = System.DateTime.UtcNow;
        }

        /// <summary>
        /// The name of entity
        /// </summary>
        [DataMember]
        public string EntityName { get; set; }

        /// <summary>
        /// The server sending this entity via loadbalancer
        /// </summary>
        [DataMember]
        public string SendingServerName { get; set; }

        /// <summary>
        /// Utc time when created
        /// </summary>
        [DataMember]
        public System.Nullable<System.DateTime> TimeCreated { get; set; }

    }
}
