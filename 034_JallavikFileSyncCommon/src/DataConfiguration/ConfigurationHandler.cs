using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.Common;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    /// <summary>
    /// This is a singleton class. It is a utility class to handle connection string initialization
    /// at startup. This class takes the connection strings configured in FileSync at startup and
    /// dynamically writes them, together with the site details, into the app.config file.
    /// This is so that EnterpriseLib would find all the newly
    /// generated connection strings and be able to reference them. 
    /// This is not reentrant.
    /// </summary>
    [Serializable]
    public class ConfigurationHandler : IConfigurationHandler
    {
        private System.Configuration.Configuration _dataConfig;
        private List<SiteInformation> _siteInfo;
        private List<ConnectionStringSettings> _connectionStrings;
        /// <summary>
        /// Each SetupInstance call replaces this instance, so GetInstance returns whichever
        /// instance was built last.
        /// </summary>
        private static ConfigurationHandler _handler;
        /// <summary>
        /// This lock is per instance and covers only the save, not the rebuild of the sections
        /// before it.
        /// </summary>
        private object _saveConfigSectionSyncLock = new object();

        /// <summary>
        /// Sets up instance of ConfigurationHandle.
        /// </summary>
        /// <param name="connectionStrings">List of connection strings to save</param>
        /// <param name="siteInfo">List of the siteDetails</param>
        public static void SetupInstance(List<ConnectionStringSettings> connectionStrings, List<SiteInformation> siteInfo)
        {
            _handler = new ConfigurationHandler(connectionStrings, siteInfo);
        }

        /// <summary>
        /// Gets the current instance of ConfigurationHandle, which is a singleton.
        /// 
        /// </summary>
        /// <returns>THE ConfigurationHandle instance used by the application</returns>
        public static ConfigurationHandler GetInstance()
        {
            return _handler;
        }

        private ConfigurationHandler(List<ConnectionStringSettings> connectionStrings, List<SiteInformation> siteInfo)
        {
            // The two lists are paired by index: connection string i belongs to site i, so
            // siteInfo must have at least as many entries as connectionStrings.
            _connectionStrings = connectionStrings;
            _siteInfo = siteInfo;
            try
            {
                // This opens the executable's own config file, and later saves go back into that
                // file.
                _dataConfig = System.Configuration.ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None); //if server side ConfigurationUserLevel.None, else ConfigurationUserLevel.PerUserRoamingAndLocal
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Rebuilds both sections from scratch. Every existing entry is cleared, so only the sites
        /// passed to SetupInstance remain.
        /// </summary>
        private SiteDbSettingsCollection AddToConfigSection()
        {
            DebugWriter.WriteLine(DebugLevel.Startup, "Entered");
            //Let us get the connection strings tag from the file again, just to be sure.
            System.Configuration.ConfigurationManager.RefreshSection("connectionStrings");
            // A cast on a missing section gives null, so a config file without these sections
            // fails at the Clear calls below.
            ConnectionStringsSection connectionSection = (ConnectionStringsSection)_dataConfig.GetSection("connectionStrings");
            System.Configuration.ConfigurationManager.RefreshSection("siteDbStrings");
            SiteDbStringSection MySection = (SiteDbStringSection)_dataConfig.GetSection("siteDbStrings");
            try
            {
                connectionSection.ConnectionStrings.Clear();
                MySection.SiteDbStrings.Clear();
                // ForceSave makes sure the sections are written even when the save mode would
                // otherwise treat them as unchanged.
                connectionSection.SectionInformation.ForceSave = true;
                MySection.SectionInformation.ForceSave = true;
                for (int i = 0; i < _connectionStrings.Count; i++)
                {
                    //Each iteration represents a strategies db (not content).
                    DebugWriter.WriteLine(DebugLevel.Startup, string.Format("Going through connection string {0}", i + 1));
                    string siteName;
                    // This is equivalent to the SitePath
                    string sitePath;

                    // Everything before the last slash is taken. If WebServicePath has no slash,
                    // LastIndexOf returns -1 and Substring throws.
                    sitePath = this._siteInfo[i].WebServicePath.Substring(0, this._siteInfo[i].WebServicePath.LastIndexOf("/"));
                    DebugWriter.WriteLine(DebugLevel.Startup, string.Format("The site path is: {0}", sitePath));
                    // Names are positional, like ConnStr0 and ConnStr1, so reordering the inputs
                    // links a name to a different site.
                    siteName = "ConnStr" + i.ToString();
                    // This renames the caller's ConnectionStringSettings object in place.
                    _connectionStrings[i].Name = siteName;
                    connectionSection.ConnectionStrings.Add(_connectionStrings[i]);

                    // Add section for site info dynamically
                    SiteDbSettings siteSetting = new SiteDbSettings();
                    siteSetting.Name = siteName;
                    siteSetting.ConnectionString = _connectionStrings[i].ConnectionString;
                    DebugWriter.WriteLine(DebugLevel.Startup, string.Format("The WebServicePath is: {0}", _siteInfo[i].WebServicePath));
                    
                    siteSetting.SitePath = this._siteInfo[i].WebServicePath.Substring(0, this._siteInfo[i].WebServicePath.LastIndexOf("/"));
                    DebugWriter.WriteLine(DebugLevel.Startup, string.Format("The SitePath is: {0}. This needs to be a proper URL.", siteSetting.SitePath));
                    siteSetting.Type = "cms400";
                    siteSetting.Active = "true";
                    try
                    {
                        // The Uri constructor throws on a relative path. The exception is logged
                        // and rethrown, which stops the whole rebuild.
                        Uri myUri = new Uri(siteSetting.SitePath);
                        string scheme = myUri.Scheme;
                        string strippedUrl = siteSetting.SitePath.Replace(scheme, "");
                        strippedUrl = strippedUrl.Replace("://", "");
                        strippedUrl = strippedUrl.Replace("/", "_");
                        strippedUrl = strippedUrl.Replace(".", "_");
                        siteSetting.ConfigDir = "site" + strippedUrl;
                        siteSetting.PhysicalPath = this._siteInfo[i].SitePhysicalPath;
                        siteSetting.PublishCatalog = this._siteInfo[i].PubCatalogName;
                        siteSetting.PrivateCatalog = this._siteInfo[i].PrivCatalogName;
                        siteSetting.PrivateAssetLocation = this._siteInfo[i].PrivateAssetLocation;
                        siteSetting.AssetLocation = this._siteInfo[i].AssetLocation;
                        siteSetting.AssetLibraryLocation = this._siteInfo[i].AssetLibraryPath;
                        siteSetting.UploadedFilesLoc = this._siteInfo[i].UploadedFilesLocation;

                        siteSetting.SMTPServer = this._siteInfo[i].SMTPServer;
                        siteSetting.SMTPPort = this._siteInfo[i].SMTPPort;
                        siteSetting.SMTPUsername = this._siteInfo[i].SMTPUsername;
                        siteSetting.SMTPPassword = this._siteInfo[i].SMTPPassword;
                        siteSetting.WebConfigSitePath = this._siteInfo[i].WebConfigSitePath;
                        siteSetting.Version = this._siteInfo[i].Version;
                        siteSetting.VersionInstallBuild = this._siteInfo[i].VersionInstallBuild;
                        siteSetting.SiteId = this._siteInfo[i].SiteId;
                        siteSetting.UniqueId = this._siteInfo[i].UniqueId;
                        siteSetting.LoadBalanced = this._siteInfo[i].LoadBalanced;
                        siteSetting.ESyncLoadBalanced = this._siteInfo[i].ESyncLoadBalanced;
                        siteSetting.EnableSyncQueue = this._siteInfo[i].EnableSyncQueue;
                        MySection.SiteDbStrings.Add(siteSetting);
                    }
                    catch( Exception ex )
                    {
                        ConsoleWriter.WriteLine(ex);
                        throw;
                    }
                } // end for
            }
            catch( Exception ex )
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
            return MySection.SiteDbStrings;
        }

        /// <summary>
        /// Saves the connection string and site info in the configuration file
        /// </summary>
        /// <returns>The Site db configuration list of connection strings and sites</returns>
        public SiteDbSettingsCollection SaveConfigSection()
        {
            DebugWriter.WriteLine(DebugLevel.Info, "Entered");
            try
            {
            // The sections are rebuilt outside the lock, so two concurrent callers can clear and
            // fill the same sections at the same time.
            SiteDbSettingsCollection MySiteDb = this.AddToConfigSection();
            DebugWriter.WriteLine(DebugLevel.Info, "Completed: AddToConfigSection()");

            lock (this._saveConfigSectionSyncLock)
            {
                // Save the configuration file.
                DebugWriter.WriteLine(DebugLevel.Info, "Going to save changes to config file.");
                // Only modified properties are saved, and the ForceSave flags set earlier make
                // sure the rebuilt sections are included.
                _dataConfig.Save(ConfigurationSaveMode.Modified);
                        DebugWriter.WriteLine(DebugLevel.Info, "Saved changes to config file.");
            }

                return MySiteDb;
            }
            catch( Exception ex )
            {
                ConsoleWriter.WriteLine(ex);
                throw;
            }
        }

        /// <summary>
        /// Exactly what it name says.
        /// </summary>
        /// <returns>List of ConnectionStringSettings specified in the configuration file</returns>
        public List<ConnectionStringSettings> GetDbConfigInfo()
        {
            // This reads the in-memory configuration opened at construction, not a fresh copy from
            // disk. A missing section gives an empty list.
            List<ConnectionStringSettings> connectionStrings = new List<ConnectionStringSettings>();
            try
            {
                ConnectionStringsSection connectionSection = (ConnectionStringsSection)_dataConfig.GetSection("connectionStrings");

                if (connectionSection != null)
                {
                    for (int i = 0; i < connectionSection.ConnectionStrings.Count; i++)
                    {
                        connectionStrings.Add(connectionSection.ConnectionStrings[i]);
                    }
                }
            }
            catch
            {
                throw;
            }
            return connectionStrings;
        }

        /// <summary>
        /// Exactly what it name says.
        /// </summary>
        /// <returns>List of SiteDbLocations specified in the configuration file</returns>
        public SiteDbConfigurationList GetSiteConfigInfo()
        {
            // This reads the in-memory configuration opened at construction, and a missing
            // siteDbStrings section gives an empty list.
            SiteDbConfigurationList sitesInfo = new SiteDbConfigurationList();
            try
            {
                SiteDbStringSection siteDbSection = (SiteDbStringSection)_dataConfig.GetSection("siteDbStrings");

                if (siteDbSection != null)
                {
                    for (int i = 0; i < siteDbSection.SiteDbStrings.Count; i++)
                    {
                        sitesInfo.Add(siteDbSection.SiteDbStrings[i]);
                    }
                }

            }
            catch
            {
                throw;
            }
            return sitesInfo;
        }

        private bool CheckAlreadyExists(ref SiteDbStringSection siteDbStringSection, string sitePath)
        {
            try
            {
                foreach (SiteDbSettings siteSetting in siteDbStringSection.SiteDbStrings)
                {
                    // Site paths are compared ordinally and case matters.
                    if (siteSetting.SitePath == sitePath)
                    {
                        return true;
                    }
                }
            }
            catch
            {
                throw;
            }
            return false;
        }
    }
}
