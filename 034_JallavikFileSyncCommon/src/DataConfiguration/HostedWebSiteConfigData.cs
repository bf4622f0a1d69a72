/*
 * Holds two serializable lists, site information records and connection string settings, for
 * hosted web sites, exposed as a data contract.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    [Serializable]
    [DataContract]
    public class HostedWebSiteConfigData
    {
        [DataMember]
        public List<SiteInformation> WebSiteInformation { set; get; }

        [DataMember]
        public List<ConnectionStringSettings> WebConnectionStringSettings { set; get; }
    }
}
