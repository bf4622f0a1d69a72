/*
 * Decides whether a hosted site is a supported CMS site by reading its web.config, filling the
 * passed SiteInformation with paths, SMTP and cloud settings along the way. IsCMSSite opens the
 * configuration by IIS names or from the web.config file in the physical folder, and requires an
 * ek_cmsversion setting that ServiceEndVersion accepts. It derives folder paths from the site path
 * and asks the CMS asset management web service for any that are missing locally. It returns true
 * only if the connection string then opens; failures are logged and turned into false.
 */
using System;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.Net;
using System.Web.Configuration;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    [Serializable]
    public class ConfigurationValidator
    {
        /// <summary>
        /// Returns if the site is a CMS site by checking the web.config
        /// This also sets up the site information object with the path variables
        /// for this site.  Path variables whose local folders do not exist
        /// are collected from the CMS, otherwise they are derived from the site path.
        /// </summary>
        public bool IsCMSSite(SiteInformation webConfigPath, ref ConnectionStringSettings connectionString)
        {
            try
            {
                System.Configuration.Configuration rootWebConfig = null;

                try
                {
                    // A leading "/" is taken as a virtual path, so the configuration is opened
                    // through IIS by application and site name; anything else is treated as a
                    // folder on disk.
                    if (webConfigPath.SitePhysicalPath.StartsWith("/"))
                    {
                        DebugWriter.WriteLine("info", string.Format("Running OpenWebConfiguration() for Application Name={0}, Site Name={1}", webConfigPath.ApplicationName, webConfigPath.SiteName), LogLevel.Ridiculous);

                        rootWebConfig = WebConfigurationManager.OpenWebConfiguration(webConfigPath.ApplicationName, webConfigPath.SiteName);
                    }
                    else
                    {
                        string mapPath = webConfigPath.SitePhysicalPath + @"\web.config";

                        // A folder without a web.config is not a CMS site, so this returns false
                        // without logging.
                        if (File.Exists(mapPath))
                        {
                            var configFileMap = new ExeConfigurationFileMap();
                            configFileMap.ExeConfigFilename = mapPath;

                            DebugWriter.WriteLine("info", string.Format("Running OpenMappedExeConfiguration() for configFile={0}", configFileMap.ExeConfigFilename), LogLevel.Ridiculous);

                            rootWebConfig =
                                System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(configFileMap,
                                    ConfigurationUserLevel.None);
                        }
                        else
                        {
                            return false;
                        }
                    }
                }
                catch (Exception e)
                {
                    // Opening failures are logged and reported as false rather than thrown.
                    ConsoleWriter.WriteLine("error", e.ToString());
                    return false;
                }

                if (rootWebConfig == null)
                {
                    DebugWriter.WriteLine("warning", "rootWebConfig is NULL. This is not normal.", LogLevel.Extreme);
                    return false;
                }

                if (0 < rootWebConfig.AppSettings.Settings.Count)
                {
                    KeyValueConfigurationElement element = rootWebConfig.AppSettings.Settings["ek_cmsversion"];
                    double version;
                    // The version is parsed with the invariant culture so a value like 8.5 reads
                    // the same under any locale; a missing or unparsable setting, like an empty
                    // appSettings section, ends in false.
                    if (null != element
                        && double.TryParse(element.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out version))
                    {
                        // IsValidVersion decides which CMS versions count; a rejected version
                        // returns false before anything is written to the site object.
                        if (true == ServiceEndVersion.IsValidVersion(version))
                        {
                            ConnectionStringsSection connectionStringsSection = rootWebConfig.GetSection("connectionStrings") as ConnectionStringsSection;
                            // The connection string is looked up by name; the ref argument
                            // receives it, or null if no entry has that name.
                            connectionString = connectionStringsSection.ConnectionStrings["Jallavik.DbConnection"];

                            Jallavik.ASM.AssetConfig.DocumentManagerData assetLocationSection =
                                rootWebConfig.GetSection("DocumentManagerData") as
                                Jallavik.ASM.AssetConfig.DocumentManagerData;

                            // StorageLocation is copied only when the DocumentManagerData section
                            // exists.
                            if (assetLocationSection != null)
                            {
                                webConfigPath.AssetLibraryPath = assetLocationSection.StorageLocation;
                            }

                            element = rootWebConfig.AppSettings.Settings["WSPath"];
                            // WebServicePath is needed later to locate the asset management
                            // service.
                            webConfigPath.WebServicePath = element.Value;

                            // Once the configuration is loaded, the site path becomes the folder
                            // holding that configuration file, and the folder paths below are
                            // built from it.
                            if (rootWebConfig.FilePath != "")
                            {
                                webConfigPath.SitePhysicalPath = System.IO.Path.GetDirectoryName(rootWebConfig.FilePath);
                            }

                            bool collectAssetLocationFromCMS = false;
                            bool collectPrivateAssetLocationFromCMS = false;
                            bool collectUploadedFilesLocationFromCMS = false;
                            bool collectUploadImagesLocationFromCMS = false;

                            // Each standard folder is derived as a subfolder of the site path with
                            // doubled separators collapsed, and the flags record which do not
                            // exist so the CMS can supply them. Workarea gets no flag and is not
                            // looked up remotely.
                            webConfigPath.AssetLocation = webConfigPath.SitePhysicalPath + @"\assets";
                            webConfigPath.AssetLocation = FilePathAdjuster.CollapseSeparators(webConfigPath.AssetLocation);

                            webConfigPath.LoadBalanced = assetLocationSection.LoadBalanced;
                            webConfigPath.ESyncLoadBalanced = assetLocationSection.ESyncLoadBalanced;

                            if (!Directory.Exists(webConfigPath.AssetLocation))
                            {
                                collectAssetLocationFromCMS = true;
                            }

                            webConfigPath.PrivateAssetLocation = webConfigPath.SitePhysicalPath + @"\privateassets";
                            webConfigPath.PrivateAssetLocation = FilePathAdjuster.CollapseSeparators(webConfigPath.PrivateAssetLocation);

                            if (!Directory.Exists(webConfigPath.PrivateAssetLocation))
                            {
                                collectPrivateAssetLocationFromCMS = true;
                            }

                            webConfigPath.UploadedFilesLocation = webConfigPath.SitePhysicalPath + @"\uploadedFiles";
                            webConfigPath.UploadedFilesLocation = FilePathAdjuster.CollapseSeparators(webConfigPath.UploadedFilesLocation);

                            if (!Directory.Exists(webConfigPath.UploadedFilesLocation))
                            {
                                collectUploadedFilesLocationFromCMS = true;
                            }

                            webConfigPath.WorkareaPath = webConfigPath.SitePhysicalPath + @"\workarea";
                            webConfigPath.WorkareaPath = FilePathAdjuster.CollapseSeparators(webConfigPath.WorkareaPath);

                            webConfigPath.UploadedImagesPath = webConfigPath.SitePhysicalPath + @"\uploadedImages";
                            webConfigPath.UploadedImagesPath = FilePathAdjuster.CollapseSeparators(webConfigPath.UploadedImagesPath);

                            if (!Directory.Exists(webConfigPath.UploadedImagesPath))
                            {
                                collectUploadImagesLocationFromCMS = true;
                            }

                            // Resolving as environment can only be resolve upon deployment
                            if (!ServiceConfiguration.IsWorkerRoleAvailable)
                            {
                                // Collect From CMS
                                if (collectAssetLocationFromCMS || collectPrivateAssetLocationFromCMS || collectUploadedFilesLocationFromCMS || collectUploadImagesLocationFromCMS)
                                {
                                    // The remote lookup happens only without a worker role and
                                    // only when at least one folder is missing; a failure here
                                    // logs and returns false for the whole site.
                                    try
                                    {
                                        // The service URL is built from WSPath by dropping its
                                        // last two path segments: x/a/b/svc.asmx becomes x/a/,
                                        // which then gets assetmanagement/assetmanagement.asmx
                                        // appended.
                                        string wsPath = webConfigPath.WebServicePath.Substring(0, webConfigPath.WebServicePath.LastIndexOf("/"));

                                        wsPath = wsPath.Substring(0, wsPath.LastIndexOf("/") + 1);
                                        wsPath += "assetmanagement/assetmanagement.asmx";

                                        var asmClient = new AssetManagementServiceReference.AssetManagementService();
                                        asmClient.Url = wsPath;
                                        // The call runs under the current process's own Windows
                                        // credentials.
                                        asmClient.Credentials = CredentialCache.DefaultCredentials;

                                        DebugWriter.WriteLine("info", string.Format("Going to: asmClient.GetDataForCurrentSite() for URL={0}", asmClient.Url));

                                        var siteInfo = asmClient.GetDataForCurrentSite();

                                        // Only the folders flagged as missing are replaced, with
                                        // forward slashes turned into backslashes; a null reply
                                        // leaves the derived paths in place.
                                        if (null != siteInfo)
                                        {
                                            if (collectAssetLocationFromCMS)
                                            {
                                                webConfigPath.AssetLocation = siteInfo.AssetsPath.Replace(@"/", @"\");
                                            }

                                            if (collectPrivateAssetLocationFromCMS)
                                            {
                                                webConfigPath.PrivateAssetLocation = siteInfo.PrivateAssetsPath.Replace(@"/", @"\");
                                            }

                                            if (collectUploadedFilesLocationFromCMS)
                                            {
                                                webConfigPath.UploadedFilesLocation = siteInfo.UploadedFilesPath.Replace(@"/", @"\");
                                            }

                                            if (collectUploadImagesLocationFromCMS)
                                            {
                                                webConfigPath.UploadedImagesPath = siteInfo.UploadedImagesPath.Replace(@"/", @"\");
                                            }
                                        }
                                    }
                                    catch (Exception e)
                                    {
                                        ConsoleWriter.WriteLine("error", e.ToString());
                                        return false;
                                    }
                                }
                            }

                            // The SMTP, site path and version keys are required: a missing one, or
                            // a non-numeric port, throws, and the outer catch turns that into
                            // false.
                            element = rootWebConfig.AppSettings.Settings["ek_SMTPServer"];
                            webConfigPath.SMTPServer = element.Value;

                            element = rootWebConfig.AppSettings.Settings["ek_SMTPPort"];
                            webConfigPath.SMTPPort = Convert.ToInt32(element.Value);

                            element = rootWebConfig.AppSettings.Settings["ek_SMTPUser"];
                            webConfigPath.SMTPUsername = element.Value;

                            element = rootWebConfig.AppSettings.Settings["ek_SMTPPass"];
                            // The stored password is passed through ConfigEncoding in its
                            // reversing direction before being kept on the site object.
                            webConfigPath.SMTPPassword = ConfigEncoding.EncodeString(false, element.Value);

                            element = rootWebConfig.AppSettings.Settings["ek_sitePath"];
                            webConfigPath.WebConfigSitePath = element.Value;

                            element = rootWebConfig.AppSettings.Settings["ek_buildNumber"];
                            // The version is the trimmed build number followed directly by the
                            // trimmed service pack, with no separator.
                            webConfigPath.Version = element.Value.Trim() + rootWebConfig.AppSettings.Settings["ek_ServicePack"].Value.Trim();

                            if (rootWebConfig.AppSettings.Settings["ek_InstallBuild"] != null)
                            {
                                webConfigPath.VersionInstallBuild = rootWebConfig.AppSettings.Settings["ek_InstallBuild"].Value.Trim();
                            }

                            // Each cloud storage setting is copied only when present, so an absent
                            // key keeps whatever value the site object already had.
                            if (rootWebConfig.AppSettings.Settings["ek_CloudStorageType"] != null)
                            {
                                webConfigPath.CloudStorageType = rootWebConfig.AppSettings.Settings["ek_CloudStorageType"].Value;
                            }

                            if (rootWebConfig.AppSettings.Settings["ek_CloudAccountId"] != null)
                            {
                                webConfigPath.CloudAccountId = rootWebConfig.AppSettings.Settings["ek_CloudAccountId"].Value;
                            }

                            if (rootWebConfig.AppSettings.Settings["ek_CloudAccountKey"] != null)
                            {
                                webConfigPath.CloudAccountKey = rootWebConfig.AppSettings.Settings["ek_CloudAccountKey"].Value;
                            }

                            if (rootWebConfig.AppSettings.Settings["ek_CloudContainer"] != null)
                            {
                                webConfigPath.CloudContainer = rootWebConfig.AppSettings.Settings["ek_CloudContainer"].Value;
                            }

                            // Computed from the site id and the connection string; if no
                            // Jallavik.DbConnection entry was found, this throws into the outer
                            // catch and the result is false.
                            webConfigPath.UniqueId = SearchServiceUtil.GetUniqueSiteId(webConfigPath.SiteId, connectionString.ConnectionString);

                            if (rootWebConfig.AppSettings.Settings["EnableSyncQueue"] != null)
                            {
                                string enableSyncQueue = rootWebConfig.AppSettings.Settings["EnableSyncQueue"].Value;
                                // Any casing of "true" enables the queue, and any other value
                                // disables it; a missing key leaves the property as it was.
                                webConfigPath.EnableSyncQueue = (enableSyncQueue.ToLower() == "true");
                            }

                            try
                            {
                                // The result is true only if a connection with this string
                                // actually opens; everything read above stays on the site object
                                // either way.
                                if (IsConnectionStringValid(connectionString.ConnectionString))
                                {
                                    return true;
                                }

                                webConfigPath = null;
                                return false;
                            }
                            catch (Exception e)
                            {
                                ConsoleWriter.WriteLine("error", e.ToString());
                            }
                            return false;
                        }
                        return false;
                    }
                }
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine("error", e.ToString());
                return false;
            }
            return false;
        }

        /// <summary>
        /// Opens and immediately disposes a connection as a reachability test; any exception is
        /// logged with the password masked and reported as false.
        /// </summary>
        public static bool IsConnectionStringValid(string connectionString)
        {
            try
            {
                using (System.Data.SqlClient.SqlConnection connection = new System.Data.SqlClient.SqlConnection(connectionString))
                {
                    connection.Open();
                }
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine("error", string.Format("Error connecting to connection string: {0}", MaskPassword(connectionString)));
                ConsoleWriter.WriteLine("error", e.ToString());
                ConsoleWriter.WriteLine("info", "Returning False");
                return false;
            }
            return true;
        }

        private static string MaskPassword(string connectionString)
        {
            try
            {
                // Rebuilds the string with any password replaced by asterisks; a string the
                // builder cannot parse is replaced by a fixed placeholder, so its raw text is not
                // logged.
                var builder = new System.Data.SqlClient.SqlConnectionStringBuilder(connectionString);
                if (!string.IsNullOrEmpty(builder.Password))
                {
                    builder.Password = "*****";
                }
                return builder.ConnectionString;
            }
            catch (Exception)
            {
                return "(unreadable connection string)";
            }
        }
    }
}
