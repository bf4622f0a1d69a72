#region

using System;
using System.Collections.Generic;
using System.Configuration;
using Jallavik.ASM.AssetConfig;
using Jallavik.Cms.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.WindowsServices.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;

#endregion

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Object holds Jallavik data
    /// </summary>
    [Serializable]
    public sealed class SiteDBCommonData : ISiteDBCommonData
    {
        #region Variables

        #region Static Variables

        public static readonly string _contentWSUrl = "/webservices/contentws.asmx";
        public static readonly string _contentserviceWSUrl = "/webservices/contentservice.asmx";
        public static readonly string _searchWSUrl = "/webservices//WebServiceAPI/Search/SearchManager.asmx";
        public static readonly string _contentWSUrl2 = "/webservices/webserviceapi/content/content.asmx";
        /// <summary>
        /// The web service returns at most this many documents per call, so callers must page
        /// requests in batches of this size.
        /// </summary>
        public static readonly int _maxWSDocs = 25; //Harded coded in to Jallavik web service

        /// <summary>
        /// The singleton SiteDBCommonData instance
        /// </summary>
        private static SiteDBCommonData _instance = null;
        #endregion

        // object used for thread-safe access to the database IDs
        object _databaseIdsLock = new object();

        // Dictionary that holds all IDs and their database info
        private Dictionary<string, string> _databaseIDs = new Dictionary<string, string>();

        // Array of config info for file service databases
        private List<ConnectionStringSettings> _conStringStrs;

        private SiteDbConfigurationList _siteDbs;

        #endregion

        #region Constructors

        /// <summary>
        /// Returns the singleton SiteDBCommonData instance
        /// </summary>
        /// <returns>SiteDBCommonData instance</returns>
        public static SiteDBCommonData GetInstance()
        {
            // The check is not locked, so two threads arriving together on first use can each
            // build an instance; the constructor also hits the databases.
            if (_instance == null)
            {
                _instance = new SiteDBCommonData();
            }

            return _instance;
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Constructor that is marked private to prevent calling it indirectly from other classes/methods
        /// </summary>
        private SiteDBCommonData()
        {
            // Initialize must run before GetAllIDsForDB, which walks _siteDbs and would fail on
            // the null list otherwise.
            DebugWriter.MarkMethodEntry("info");
            Initialize();
            GetAllIDsForDB();
            DebugWriter.MarkMethodCompletion("info");
        }

        /// <summary>
        /// Holds the config info for the site DBs
        /// </summary>
        public SiteDbConfigurationList SiteDatabases
        {
            get
            {
                return _siteDbs;
            }

            set
            {
                this._siteDbs = value;
            }
        }

        /// <summary>
        /// Called by Service Service on start
        /// </summary>
        public void Initialize()
        {
            try
            {
                //the following condition is for external use and testing (in case the DocumentManagerData instance is not set, we will set it
                if (DocumentManagerData.Instance == null)
                {
                    Jallavik.ASM.AssetConfig.DocumentManagerData.Instance = new Jallavik.ASM.AssetConfig.DocumentManagerData();
                }

                // Store Array of config info for file service databases
                IConfigurationHandler ch = ConfigurationHandler.GetInstance();

                if (ch == null)
                {
                    DebugWriter.WriteLine("warning", "IConfigurationHandler is NULL.");
                }

                // If the handler is null this line throws; the warning above only logs and does
                // not stop execution.
                _conStringStrs = ch.GetDbConfigInfo();

                _siteDbs = ch.GetSiteConfigInfo();

                // Dictionary that holds all IDs and their database info
                _databaseIDs = new Dictionary<string, string>(5);

                // Runs after _databaseIDs is replaced with an empty dictionary, so
                // PrepareServiceForIDs always sees a count of zero here.
                PrepareServiceForIDs();
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine("error", ex.ToString());

                // If the service has completed starting-up...
                // (in other words, we're NOT still starting-up)
                if (EwsMemoryState.ServiceStartSuccessfullyCompleted != null)
                {
                    // Only rethrows once start-up has fully succeeded; during start-up, or when
                    // the flag is null or false, the error is logged and swallowed, leaving fields
                    // possibly unset.
                    if (EwsMemoryState.ServiceStartSuccessfullyCompleted.Value == true)
                    {
                        // We don't want the service to start-up if these initialization fails.
                        // The reason for this is the areas relying on the initialization return null causing exceptions themselves (in a callback function) 
                        // which are not easy to trace/trap.
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the config info for the site DBs
        /// </summary>
        public SiteDbConfigurationList SiteDbConfigList
        {
            get
            {
                return _siteDbs;
            }
        }

        /// <summary>
        /// Returns a dictionary containing the database(s) info and corresponding IDs
        /// </summary>
        public Dictionary<string, string> GetAllIDsForDB()
        {
            try
            {
                DebugWriter.MarkMethodEntry("info");

                // The dictionary is rebuilt from scratch, so IDs added earlier by GetDatabaseInfo
                // for sites no longer configured are dropped.
                _databaseIDs.Clear();

                foreach (SiteDbSettings s in _siteDbs)
                {
                    try
                    {
                        // Entries with an empty name are skipped; a null name is not equal to ""
                        // and reaches GetServerData.
                        if (s.Name != "")
                        {
                            var machineInfo = new JallavikMachineInfo(); 
                            machineInfo.GetServerData(s.Name);
                                      
                            DebugWriter.WriteLine("info", String.Format("Called GetServerData() for {0}", s.Name));

                            // When two site databases report the same identification, the first
                            // one configured wins and later ones are ignored.
                            if (!_databaseIDs.ContainsKey(machineInfo.Identification))
                            {
                                _databaseIDs.Add(machineInfo.Identification, s.Name);

                                DebugWriter.WriteLine("info", String.Format("Added '{0}' and '{1}' into the _databaseIDs dictionary.", machineInfo.Identification, s.Name));
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine("error", ex.ToString());
                        // Any failure for one site aborts the whole rebuild, leaving the
                        // dictionary partly filled.
                        throw;
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine("error", ex.ToString());
                throw;
            }

            return _databaseIDs;
        }

        /// <summary>
        /// Returns database information using a unique ID string (GUID)
        /// </summary>
        /// <param name="ID">The unique ID</param>
        public string GetDatabaseInfo(String ID)
        {
            DebugWriter.MarkMethodEntry("info");

            lock (_databaseIdsLock)
            {
                // _databaseIDs is assigned a new dictionary in Initialize, so this branch only
                // runs if something else set it to null.
                if (_databaseIDs == null)
                {
                    Initialize();
                }

                if (ID != null)
                {
                    // Found in the collection, so return it
                    if (_databaseIDs.ContainsKey(ID))
                    {
                        // Fast path: a known ID returns without touching configuration.
                        return _databaseIDs[ID];
                    }
                    else
                    {
                        try
                        {
                            // Probably created a new CMS site directory, so update the dataconfig.xml file
                            IReadCMSConfigInfo rcfi = new ReadCMSConfigInfo();
                            // An unknown ID triggers a full reload of the site configuration and a
                            // rebuild of the ID table, all under the lock, so concurrent lookups
                            // wait for it.
                            _conStringStrs = rcfi.GetCMSConnectionStrings();
                            rcfi.GetCmsSites();

                            IConfigurationHandler ch = ConfigurationHandler.GetInstance();
                            SiteDbSettingsCollection sdcl = ch.SaveConfigSection();

                            // Clear Configuration cache
                            ConfigurationManager.RefreshSection("connectionStrings");
                            // Both sections are refreshed so the next read of ConfigurationManager
                            // picks up the file just saved.
                            ConfigurationManager.RefreshSection("siteDbStrings");

                            SiteDbConfigurationList sdList = new SiteDbConfigurationList();

                            for (int i = 0; i < sdcl.Count; i++)
                            {
                                sdList.Add(sdcl[i]);

                                try
                                {
                                    var machineInfo = new JallavikMachineInfo();
                                    machineInfo.GetServerData(sdcl[i].Name);

                                    // IDs already present, including ones from the earlier table,
                                    // are kept rather than replaced.
                                    if (_databaseIDs.ContainsKey(machineInfo.Identification))
                                    {
                                        continue;
                                    }
                                    _databaseIDs.Add(machineInfo.Identification, sdcl[i].Name);
                                }
                                catch
                                {
                                    // On failure the requested ID is mapped to this site before
                                    // rethrowing; Add throws instead if that ID was already added
                                    // by an earlier failed site.
                                    _databaseIDs.Add(ID, sdcl[i].Name);
                                    throw;
                                }
                            }

                            // _siteDbs is replaced only after every site was read without error.
                            _siteDbs = sdList;
                        }
                        catch
                        {
                            throw;
                        }
                    }
                }

                // Returns null when the ID is null or still unknown after the reload.
                if (ID != null && _databaseIDs.ContainsKey(ID))
                    return _databaseIDs[ID];
                else
                    return null;
            }
        }

        /// <summary>
        /// This method is only used in the scenario when the server starts up for the first time after being setup using the setup tool
        /// </summary>
        private void PrepareServiceForIDs()
        {
            // Because the dictionary count can only match or fall below the number of configured
            // sites, this condition is true whenever it is reached from Initialize.
            if (GetDatabaseIDs().Count <= SiteDbConfigList.Count)
            {
                try
                {
                    UpdateServerData();
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Creates the server data records for the site databases
        /// </summary>
        public void UpdateServerData()
        {
            try
            {
                DebugWriter.MarkMethodEntry("info");

                foreach (SiteDbSettings s in _siteDbs)
                {
                    try
                    {
                        if (s.Name != "")
                        {
                            var dpf = new DatabaseProviderFactory();
                            // db is created but not used below; creating it still fails early if
                            // the connection name is not configured.
                            Database db = dpf.Create(s.Name);
                            String hostName = ServiceConfiguration.GetHostName();
                            var sd = new ServerData();
                            // Looks up an existing record for this host in this site database;
                            // null means none exists yet.
                            sd = sd.GetServerData(hostName, s.Name);

                            if (sd == null)
                            {
                                sd = new ServerData();
                                sd.Identification = ConfigManager.GetNameForStore();
                                sd.PdfCallbackUrl = s.SitePath + _contentWSUrl;
                                sd.SiteAddress = hostName;
                                sd.Active = true;
                                sd.DateModified = DateTime.UtcNow;
                            }
                            // Create is called for both a new record and one just read back.
                            sd.Create(s.Name);
                        }
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                        throw;
                    }
                }

                // The ID table is rebuilt after the records are written so it reflects the new
                // identifications.
                GetAllIDsForDB();

                DebugWriter.MarkMethodCompletion("info");
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns the complete IDs for the database(s)
        /// </summary>
        public Dictionary<string, string> GetDatabaseIDs()
        {
            return _databaseIDs;
        }

        #endregion
    }

    /// <summary>
    /// Object holds sync paths for all the upload paths in CMS 
    /// </summary>
    public class SitePathsForSync
    {
        #region Ctor

        /// <summary>
        /// Creates an empty set of sync paths
        /// </summary>
        public SitePathsForSync()
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Path to assets folder
        /// </summary>
        public string AssetsPath { get; set; }

        /// <summary>
        /// Path to privateassets folder
        /// </summary>
        public string PrivateAssetsPath { get; set; }

        /// <summary>
        /// Path to uploadedfiles folder
        /// </summary>
        public string UploadedFilesPath { get; set; }

        /// <summary>
        /// Path to uploadedimages folder
        /// </summary>
        public string UploadedImagesPath { get; set; }

        #endregion
    }
}
