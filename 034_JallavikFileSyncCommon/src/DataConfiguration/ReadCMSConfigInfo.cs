using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data.Common;
using System.Diagnostics;
using System.Linq;
using System.ServiceModel;
using Jallavik.WindowsServices.Common;
using ServiceConfiguration = Jallavik.WindowsServices.Common.ServiceConfiguration;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    /// <summary>
    /// Summary description for ReadCMSConfigInfo
    /// </summary>
    [ExceptionCallHandler("Log Policy")]
    [Tag("Logger")]
    public class ReadCMSConfigInfo : IReadCMSConfigInfo
    {
        #region Data members

        /// <summary>
        /// Site and connection-string lists are static, so every instance shares the last discovery
        /// result; a later successful run replaces them for all instances.
        /// </summary>
        private static List<SiteInformation> _cmsWebDirs;
        private static List<ConnectionStringSettings> _connectionStrings;
        private static ConfigurationHandler _handler;
        public EventLog _jallavikWinServLog = null;

        #endregion

        #region Ctor/Dtor

        /// <summary>
        /// Caches only successful connection checks, keyed by the raw connection string, so a
        /// database that comes online later is still re-tested.
        /// </summary>
        private static readonly DataCacheHelper<string, bool?> _connStringValidityCacheHelper = new DataCacheHelper<String, Boolean?>(1);
        /// <summary>
        /// Set only after a run completes without throwing, so a failed discovery is repeated the
        /// next time an instance is constructed.
        /// </summary>
        private static bool _getAllSitesUsingDirectoryServiceSuccessfullyRanBefore = false;
        private static bool _getAllSitesUsingHostedWebServiceSuccessfullyRanBefore = false;

        /// <summary>
        /// The Unity framework requires that we have a constructor with no parameters to instantiate the instance of the class.
        /// </summary>
        [InjectionConstructor]
        public ReadCMSConfigInfo()
        {
            DebugWriter.MarkMethodEntry();
            // Chooses the discovery source once per construction: the local IIS metabase when no
            // worker role is available, otherwise the hosted configuration service.
            if (ServiceConfiguration.IsWorkerRoleAvailable == false)
            {
                if (_getAllSitesUsingDirectoryServiceSuccessfullyRanBefore == false)
                {
                    GetAllSitesUsingDirectoryService();
                }
            }
            else
            {
                if (_getAllSitesUsingHostedWebServiceSuccessfullyRanBefore == false)
                {
                    GetAllSitesUsingHostedWebService();
                }
            }
            DebugWriter.MarkMethodCompletion();
        }

        /// <summary>
        /// Builds the site and connection-string lists from local IIS, keeps only sites the
        /// validator accepts as CMS sites, then drops duplicate sites that share a physical path.
        /// </summary>
        private void GetAllSitesUsingDirectoryService()
        {
            try
            {
                IReadIISInfo iisInfo = new ReadIISInfo();
                List<SiteInformation> iisSites = iisInfo.GetWebDirs();

                _connectionStrings = new List<ConnectionStringSettings>();
                _cmsWebDirs = new List<SiteInformation>();

                var siteInfoToConnStringMap = new Dictionary<SiteInformation, ConnectionStringSettings>();

                // One settings object is passed by ref for every site; the validator may replace
                // it, so the map must store whatever reference is current for each site.
                var tmpConnectionString = new ConnectionStringSettings();
                foreach (SiteInformation site in iisSites)
                {
                    var configVal = new ConfigurationValidator();
                    // now we need to check to see if this is a valid Jallavik site
                    if (configVal.IsCMSSite(site, ref tmpConnectionString))
                    {
                        _cmsWebDirs.Add(site);
                        // A site with an empty connection string is still kept as a site, but its
                        // connection string is not added to the list.
                        if (tmpConnectionString.ConnectionString != "")
                        {
                            _connectionStrings.Add(tmpConnectionString);
                        }
                        siteInfoToConnStringMap.Add(site, tmpConnectionString);
                    }
                }

                // check for duplicate underlying web project directories, if so, get rid of the sites with sub-applications in IIS (i.e. they are not root site)
                List<SiteInformation> sitesToRemove = new List<SiteInformation>();
                List<string> siteCheckForDuplicatesExistence = new List<string>();
                // go through each phycial path that is duplicated to get an easier to read list
                foreach (var siteInfo in _cmsWebDirs)
                {
                    // Paths are compared lower-cased, so "C:\Web" and "c:\web" count as one path,
                    // and each path is examined only once.
                    if (!string.IsNullOrEmpty(siteInfo.SitePhysicalPath) && !siteCheckForDuplicatesExistence.Contains(siteInfo.SitePhysicalPath.ToLower()))
                    {
                        List<SiteInformation> siteInformations = _cmsWebDirs.Where(p => p.SitePhysicalPath != null && p.SitePhysicalPath.ToLower() == siteInfo.SitePhysicalPath.ToLower()).ToList();
                        siteCheckForDuplicatesExistence.Add(siteInfo.SitePhysicalPath.ToLower());
                        if (siteInformations.Count > 1)
                        {
                            // When one path is shared by root and non-root entries, the root ("/")
                            // entries are the ones removed. If all entries are root, or none are,
                            // nothing is removed.
                            List<SiteInformation> rootSites = siteInformations.Where(p => p.ApplicationName == "/").ToList();
                            if (rootSites.Count < siteInformations.Count)
                            {
                                // some are non-root sites
                                sitesToRemove.AddRange(rootSites);
                            }
                        }
                    }
                }

                // now we need to get rid of the sites that are in error
                if (sitesToRemove.Count > 0)
                {
                    for (int i = 0; i < sitesToRemove.Count; i++)
                    {
                        // The connection string is removed by reference from the map, so a site's
                        // entry goes away only when it is the same object that was added for that
                        // site.
                        if (siteInfoToConnStringMap.ContainsKey(sitesToRemove[i]))
                        {
                            ConnectionStringSettings connSet = siteInfoToConnStringMap[sitesToRemove[i]];
                            if (_connectionStrings.Contains(connSet))
                            {
                                _connectionStrings.Remove(connSet);
                            }
                        }
                        _cmsWebDirs.Remove(sitesToRemove[i]);
                    }
                }

                _getAllSitesUsingDirectoryServiceSuccessfullyRanBefore = true;
                DebugWriter.WriteLine("info", string.Format("Found {0} valid jallavik connection strings.",
                                                    _connectionStrings.Count), 1);
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Polls the hosted configuration service until it returns data. Each attempt waits 120
        /// seconds first, so 30 attempts take at least an hour.
        /// </summary>
        private void GetAllSitesUsingHostedWebService()
        {
            HostedWebSiteConfigData iisSites = null;
            // Both counters start at 1. The loop stops once retryCount passes 30 or
            // unexpectedExCount passes 5, which means five unexpected failures in a row stop it.
            int retryCount = 1;
            int unexpectedExCount = 1;
            string iisConfigEndpoint = string.Empty;
            bool retryNecessary = false;

            try
            {
                iisConfigEndpoint = ServiceConfiguration.GetIISConfigEndpoint();
                do 
                {
                    retryNecessary = false;
                    ConsoleWriter.WriteLine(string.Format("HostedWebSiteConfigService:{0}, Iteration:{1}", iisConfigEndpoint, retryCount));
                    var hostedWebSiteConfigService = new EndpointAddress(iisConfigEndpoint);
                    // The sleep runs before every attempt, including the first, so construction
                    // always blocks for at least two minutes on this path.
                    System.Threading.Thread.Sleep(120000); //added to give time line for IIS to come up
                    try
                    {
                        BasicHttpBinding binding = new BasicHttpBinding();

                        using (ChannelFactory<IHostedWebSiteConfigService> channelFactory = new ChannelFactory<IHostedWebSiteConfigService>(binding, hostedWebSiteConfigService))
                        {
                            IHostedWebSiteConfigService configServiceProxy = channelFactory.CreateChannel();
                            // Get the IIS site info
                            iisSites = configServiceProxy.GetAllWebSiteConfigData();
                            ((IClientChannel)configServiceProxy).Close();
                        }
                    }
                    catch (EndpointNotFoundException epNotFoundEx)
                    {
                        // endpoint not available yet.
                        ConsoleWriter.WriteLine("error", "Endpoint not found.");
                        ConsoleWriter.WriteLine(epNotFoundEx);
                        retryNecessary = true;
                    }
                    catch (ServiceActivationException svcActEx)
                    {
                        // this is the error if ASM is unavailable
                        ConsoleWriter.WriteLine("error", "ServiceActivation failed.");
                        ConsoleWriter.WriteLine(svcActEx);
                        retryNecessary = true;
                    }
                    catch (Exception ex)
                    {
                        // some unexpected exception has been reported, let us be gracetful until retries ensure so.
                        unexpectedExCount++;
                        ConsoleWriter.WriteLine("error", "Endpoint found but exception raised");
                        ConsoleWriter.WriteLine(ex);
                        retryNecessary = true;
                    }

                    retryCount++;
                    // The worker-role flag is read again on each pass, so the loop can stop early
                    // if the role becomes unavailable while waiting.
                    if (ServiceConfiguration.IsWorkerRoleAvailable == false || unexpectedExCount > 5 || retryCount > 30)
                    {
                        ConsoleWriter.WriteLine("error", string.Format("Exiting from HostedWebSiteConfigService[WorkerRoleAvailable:{0}, ExceptionCount:{1}, RetryCount:{2}]", ServiceConfiguration.IsWorkerRoleAvailable, unexpectedExCount, retryCount));
                        break;
                    }
                } while (iisSites == null);

                if (iisSites != null)
                {
                    ConsoleWriter.WriteLine("info", "RemoteSiteInforamtion Retrieved");
                    if (iisSites.WebSiteInformation != null && iisSites.WebSiteInformation.Count > 0)
                    {
                        ConsoleWriter.WriteLine("info", String.Format("WebSiteInformation:{0}", iisSites.WebSiteInformation[0].SitePhysicalPath));
                    }
                    if (iisSites.WebConnectionStringSettings != null && iisSites.WebConnectionStringSettings.Count > 0)
                    {
                        // Masked before logging so the password never reaches the console output.
                        ConsoleWriter.WriteLine("info", String.Format("WebConnectionStringSettings:{0}", GetLoggableConnectionString(iisSites.WebConnectionStringSettings[0].ConnectionString)));
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine("error", "Critical Exception raised from HostedWebSiteConfigService");
                ConsoleWriter.WriteLine(ex);
                // A failure outside the retry loop leaves the success flag unset, so the next
                // construction tries again.
                retryNecessary = true;
            }

            // The shared lists are replaced only when data arrived. Otherwise any lists from an
            // earlier run stay as they were.
            if (iisSites != null)
            {
                _cmsWebDirs = iisSites.WebSiteInformation;
                _connectionStrings = iisSites.WebConnectionStringSettings;
            }

            // A retry flagged on the last pass also leaves the success flag unset, even if data
            // was returned.
            if (retryNecessary == false)
                _getAllSitesUsingHostedWebServiceSuccessfullyRanBefore = true;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// saves the CMS config elements 
        /// </summary>
        public void SaveCMSConfigInfo()
        {
            try
            {
                List<ConnectionStringSettings> connStringList = GetCMSConnectionStrings();
                // Saves the connection strings and sites currently held in the shared lists, so it
                // reflects whichever discovery path last ran.
                ConfigurationHandler.SetupInstance(connStringList, _cmsWebDirs);
                _handler = ConfigurationHandler.GetInstance();
                _handler.SaveConfigSection();
            }
            catch
            {
                throw;
            }
        }

        public List<SiteInformation> GetCmsSites()
        {
            return _cmsWebDirs;
        }

        public List<ConnectionStringSettings> GetCMSConnectionStrings()
        {
            return _connectionStrings;
        }

        #endregion

        #region Public Properties

        public EventLog Log
        {
            get { return _jallavikWinServLog; }
            set { _jallavikWinServLog = value; }
        }

        #endregion

        /// <summary>
        /// Validates whether the connection string is valid and connects to an actual database
        /// </summary>
        /// <param name="connectionString"></param>
        /// <returns></returns>
        public static bool IsConnectionStringValid(ConnectionStringSettings connectionString)
        {
            // check the validty cache, if successful dont retry connection - only cache it if the connection it successful,
            // otherwise we could cache it and the dB might come online later and then it could never be checked once it existed
            bool? connStringValid = null;
            // A hit returns the cached value, which is always true because only true is ever
            // added.
            if (_connStringValidityCacheHelper.GetCachedItem(connectionString.ConnectionString, ref connStringValid) && connStringValid.HasValue)
            {
                // only true should be cached, because false will be assigned immediately below anyway
                return connStringValid.Value;
            }
            // try connecting to see if it is really a DB that exits and we can connect to
            try
            {
                // A false result without an exception is not cached and is reported as invalid.
                if (ConfigurationValidator.IsConnectionStringValid(connectionString.ConnectionString))
                {
                    _connStringValidityCacheHelper.AddToCache(connectionString.ConnectionString, true);
                }
                else
                {
                    return false;
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine("error", String.Format("Error '{0}' connecting to connection string: {1}",
                                            ex.Message, GetLoggableConnectionString(connectionString.ConnectionString)));
                // invalid connection, don't include it in the connections to be monitored
                return false;
            }
            return true;
        }

        /// <summary>
        /// Strips the password and pwd keys before a connection string is logged. A string that
        /// cannot be parsed logs as empty, so nothing is leaked.
        /// </summary>
        private static string GetLoggableConnectionString(string connectionString)
        {
            try
            {
                var builder = new DbConnectionStringBuilder();
                builder.ConnectionString = connectionString ?? string.Empty;
                builder.Remove("password");
                builder.Remove("pwd");
                return builder.ConnectionString;
            }
            catch (ArgumentException)
            {
                return string.Empty;
            }
        }
    }
}
