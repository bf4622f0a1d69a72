/*
 * Names the peer server; the name can be set only inside this assembly.
 */
namespace Jallavik.Cms.CoreService
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class PeerServerDetails
    {
        [DataMember]
        public string ServerName { get; internal set; }
    }
}
