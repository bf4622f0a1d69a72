using System;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core.Enum
{
    // Summary:
    //     Defines the possible behavior for the proxy connection.
    [Serializable]
    [DataContract]
    public enum ConnectionMode
    {
        // Summary:
        //     The client browser's settings are read to determine if the site has a proxy
        //     server that it uses to connect to external hosts.
        [EnumMember]
        AutoDetect = 0,
        //
        // Summary:
        //     Do not use a proxy server, always connect directly to the remote hosts.
        [EnumMember]
        Direct = 1,
        //
        // Summary:
        //     Specifies that the WebProxy object should use a specific proxy for the session.
        [EnumMember]
        Proxy = 2,
    }
}
