/*
 * Adds lookups to a list of SiteDbSettings: by database name, by server and database taken from a
 * connection string, by unique ID, and by connection plus physical path. It also projects entries
 * into SiteDbRecord pairs. Find and FindAll pass a shared predicate that reads the _database
 * field, so that field is set before each search. The connection-based lookups compare the values
 * ConnStringParser extracts for the server and database keys and return the first match or null.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    /// <summary>
    /// Configuration data for the services specific configuration.
    /// NOTE: The individual services will use it. It is left to the service itself to determine how to parse and evaluate the data
    /// </summary>
    [Serializable]
    public class SiteDbConfigurationList : List<SiteDbSettings>
    {
        public SiteDbConfigurationList()
            : base()
        { }

        public SiteDbConfigurationList(int capacity)
            : base(capacity)
        { }

        public SiteDbConfigurationList(IEnumerable<SiteDbSettings> collection)
            : base(collection)
        { }

        /// <summary>
        /// Search key for GetSiteDBSettingsForDatabase; it holds the name passed to the most recent
        /// Find or FindAll.
        /// </summary>
        private string _database;
        
        public SiteDbSettings Find(string database)
        {
            _database = database;
            return (base.Find(GetSiteDBSettingsForDatabase));
        }

        public List<SiteDbSettings> FindAll(string database)
        {
            _database = database;
            return (base.FindAll(GetSiteDBSettingsForDatabase));
        }

        /// <summary>
        /// Case-insensitive match on Name through ToLower, so 'SiteDB' matches 'sitedb'.
        /// </summary>
        private bool GetSiteDBSettingsForDatabase(SiteDbSettings settings)
        {
            if (settings.Name.ToLower() == _database.ToLower())
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Matches an entry when the values ConnStringParser returns for the 'initial
        /// catalog'/'database' keys and for the 'server' key both equal those of the given string
        /// exactly. A null list means this list is searched. Returns the first match, or null when
        /// there is none.
        /// </summary>
        public SiteDbSettings GetSiteDBSettingsForConnection(string connectionString, SiteDbConfigurationList settingsList = null)
        {
            if (settingsList == null)
            {
                settingsList = this;
            }

            ServiceSpecificConfigData serviceSpecificConfigData = new ServiceSpecificConfigData();

            var dbs = settingsList.Where(siteDbData =>
                    (ConnStringParser.GetValue(siteDbData.ConnectionString, "initial catalog", "database") 
                        == ConnStringParser.GetValue(connectionString, "initial catalog", "database") &&
                    ConnStringParser.GetValue(siteDbData.ConnectionString, "server") == ConnStringParser.GetValue(connectionString, "server"))    );

            if (dbs.Count() > 0)
            {
                return (dbs.ToList())[0];
            }
            return null;
        }

        /// <summary>
        /// Case-insensitive match on UniqueId that returns the first hit or null; the argument and
        /// every entry's UniqueId must be non-null.
        /// </summary>
        public SiteDbSettings GetSiteDBSettingsForUniuqeId(string uniqueId)
        {
            ServiceSpecificConfigData serviceSpecificConfigData = new ServiceSpecificConfigData();

            var dbs = this.Where(siteDbData => (siteDbData.UniqueId.ToLower() == uniqueId.ToLower()));

            if (dbs.Count() > 0)
            {
                return (dbs.ToList())[0];
            }
            return null;
        }

        /// <summary>
        /// Works like the connection lookup above, but also requires the entry's PhysicalPath to
        /// equal sitePath ignoring case, and skips null entries. The first hit is copied into a new
        /// ServiceSpecificConfigData that carries only Database, SitePath, Version and
        /// VersionInstallBuild; its other fields keep the parameterless-constructor defaults.
        /// Returns null when nothing matches.
        /// </summary>
        public ServiceSpecificConfigData GetSiteDBSettingsForConnection(
            SiteDbConfigurationList settingsList, string connectionString, string sitePath)
        {
            if (settingsList == null)
            {
                settingsList = this;
            }
            ServiceSpecificConfigData serviceSpecificConfigData = new ServiceSpecificConfigData();
            var dbSettingsValues = settingsList.Where(siteDbData => (siteDbData != null && 
                                                                (ConnStringParser.GetValue(siteDbData.ConnectionString, "initial catalog", "database") == 
                                                                ConnStringParser.GetValue(connectionString, "initial catalog", "database") &&
                                                                ConnStringParser.GetValue(siteDbData.ConnectionString, "server") == 
                                                                ConnStringParser.GetValue(connectionString, "server") &&
                                                                sitePath.ToLower() == siteDbData.PhysicalPath.ToLower())));

            if (dbSettingsValues.Count() > 0)
            {
                var databaseSettings = (dbSettingsValues.ToList())[0];
                serviceSpecificConfigData.Database = databaseSettings.Name;
                serviceSpecificConfigData.SitePath = databaseSettings.SitePath;
                serviceSpecificConfigData.Version = databaseSettings.Version;
                serviceSpecificConfigData.VersionInstallBuild = databaseSettings.VersionInstallBuild;
                return serviceSpecificConfigData;
            }
            return null;
        }

        /// <summary>
        /// Projects the list passed in, not this one, into records that hold only the connection
        /// string and physical path; a null argument makes Select throw ArgumentNullException.
        /// </summary>
        public List<SiteDbRecord> GetAllSiteDBSettings(SiteDbConfigurationList settingsList)
        {
            return settingsList.Select(p => new SiteDbRecord() { ConnectionString = p.ConnectionString, PhysicalPath = p.PhysicalPath }).ToList();
        }
    }
}
