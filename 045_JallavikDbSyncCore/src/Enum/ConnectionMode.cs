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

        // The names 033 (Jallavik.DbSync.Framework) gives the same modes: Auto is resolved by
        // probing the remote database, which is then reached directly (two-tier online, through
        // its connection string) or through the data sync service (two-tier offline).
        Auto = AutoDetect,
        TwoTierOnline = Direct,
        UsingLocalConnString = Direct,
        Local = Direct,
        TwoTierOffline = Proxy,
        RemotePart = Proxy,
        Web = Proxy,
        WebService = Proxy,
    }
}
