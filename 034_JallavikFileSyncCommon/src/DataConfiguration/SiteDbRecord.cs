/*
 * A serializable data-contract pair of a database connection string and a site's physical path, as
 * produced by GetAllSiteDBSettings.
 */
using System.Runtime.Serialization;
using System;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    [Serializable]
    [DataContract]
    public class SiteDbRecord
    {
        [DataMember]
        public string ConnectionString { get; set; }
        [DataMember]
        public string PhysicalPath { get; set; }
    }
}
