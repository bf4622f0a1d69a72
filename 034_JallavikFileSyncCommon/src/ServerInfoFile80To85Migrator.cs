/*
 * Copies this machine's server-info records from ServerInfo.XML into ServerInfo85.XML, both kept
 * in a "sync" folder at the root of the drive holding the executing assembly. Migrate chooses
 * whether to run and reports an ExecutionStatus. RunMigrationProcess loads both files through
 * LoadXmlFiles, which removes duplicates from each, and selects old records whose SiteAddress
 * matches the machine name. Each selected record goes to Process80Record, which fills its remote
 * URL and name from a partner record, marks it migrated, converts its URLs and adds it unless an
 * equal record exists. The new file is saved only when something was added, then its rows are
 * checked and any warnings are logged.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using Jallavik.Sync.Framework;
using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common
{
    public static class ServerInfoFile80To85Migrator
    {
        /// <summary>
        /// True while Migrate is running; other callers wait on it.
        /// </summary>
        private static bool _migrating = false;
        /// <summary>
        /// Set in Migrate's finally block after any run, including errors and skips, so later calls
        /// return SkippedAsCompletedRunPreviously.
        /// </summary>
        private static bool _migrated = false;
        private static bool _enabled = true;
        
        /// <summary>
        /// Example: an assembly under C:\Program Files gives the root "C:\sync\".
        /// </summary>
        private static string _pathRoot = Path.GetPathRoot(Assembly.GetExecutingAssembly().Location) + "sync\\";
        private static string _xmlFileName80 = _pathRoot + "ServerInfo.XML";
        private static string _xmlFileName85 = _pathRoot + "ServerInfo85.XML";

        /// <summary>
        /// Matched against each old record's SiteAddress to pick the records to migrate.
        /// </summary>
        private static string _currentMachineName = ServiceConfiguration.GetHostName();

        /// <summary>
        /// Captured at the start of each run. The 8.5 flag decides whether the existing 8.5 file is
        /// loaded and whether added records are checked for duplicates.
        /// </summary>
        private static bool _80xmlFileExistsAtStart = false;
        private static bool _85xmlFileExistsAtStart = false;
        /// <summary>
        /// Set by Process80Record when a record is added; decides whether the 8.5 file is written.
        /// </summary>
        private static bool _85FileNeedsToBeSaved = false;

        private static SyncServerInfoList _80SyncServerInfoList = null;
        private static SyncServerInfoList _85SyncServerInfoList = null;

        /// <summary>
        /// File names are given without extension and ".XML" is appended; root is joined as-is, so
        /// it needs a trailing separator. Example: root "D:\t\" and name "A" give "D:\t\A.XML".
        /// </summary>
        public static void ChangePathRoot(string root, string xmlFileName80, string xmlFileName85, string machineName)
        {
            _pathRoot = root;
            _xmlFileName80 = _pathRoot + xmlFileName80 + ".XML";
            _xmlFileName85 = _pathRoot + xmlFileName85 + ".XML";
            _currentMachineName = machineName;
        }

        public static void ResetMigratedFlagForTest()
        {
            _migrated = false;
        }

        /// <summary>
        /// A call arriving while another run is in progress polls every 500 ms until it ends, then
        /// returns SkippedAsMigratingCurrently without migrating. Disabled calls return before the
        /// try block and so do not set _migrated.
        /// </summary>
        public static ExecutionStatus Migrate()
        {
            if (_migrated)
            {
                return ExecutionStatus.SkippedAsCompletedRunPreviously;
            }

            if (!_enabled)
            {
                return ExecutionStatus.SkippedAsDisabled;
            }

            bool skippedAsMigratingCurrently = false;
            if (_migrating)
            {
                skippedAsMigratingCurrently = true;
            }

            while (_migrating)
            {
                Thread.Sleep(500);
            }

            if (skippedAsMigratingCurrently)
            {
                return ExecutionStatus.SkippedAsMigratingCurrently;
            }
            
            try
            {
                _migrating = true;

                _80xmlFileExistsAtStart = File.Exists(_xmlFileName80);
                _85xmlFileExistsAtStart = File.Exists(_xmlFileName85);

                // Outcomes: no 8.0.2 file means skip; 8.0.2 present and 8.5 absent means migrate;
                // both present means migrate only when the config option allows it.
                if (!_80xmlFileExistsAtStart)
                {
                    DebugWriter.WriteLine(Categories.ServerInfo, "Skipping 8.0.2 to 8.5 migration as 8.0.2 file does not exist. A blank 8.5 XML file will automatically be created by the service.", OutputLevel.L1_Critical);
                    return ExecutionStatus.SkippedActualMigrationAs80FileAbsent;
                }

                if (_80xmlFileExistsAtStart && !_85xmlFileExistsAtStart)
                {
                    DebugWriter.WriteLine(Categories.ServerInfo, "Starting 8.0.2 to 8.5 migration as 8.5 file does NOT exist.", OutputLevel.L1_Critical);
                    RunMigrationProcess();
                    return ExecutionStatus.CompletedActualMigrationWith85FileAbsentAtStart;
                }

                if (_80xmlFileExistsAtStart && CommonConfig.MigrateServerInfoXml())
                {
                    DebugWriter.WriteLine(Categories.ServerInfo, "Starting 8.0.2 to 8.5 migration as migration enabled in config file.", OutputLevel.L1_Critical);
                    RunMigrationProcess();
                    return ExecutionStatus.CompletedActualMigrationWithConfigDrivenRun;
                }

                DebugWriter.WriteLine(Categories.ServerInfo, "Skipping 8.0.2 to 8.5 migration as 8.5 file exists AND migration disabled in config file.", OutputLevel.L1_Critical);
                return ExecutionStatus.SkippedActualMigrationAsConfigDrivenRunDisabled;
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                return ExecutionStatus.ExitedExecutionWithError;
            }
            finally
            {
                _migrating = false;
                _migrated = true;
            }
        }

        /// <summary>
        /// Requires the 8.0.2 file. Validation runs only when at least one record matches this
        /// machine, whether or not anything was saved.
        /// </summary>
        private static void RunMigrationProcess()
        {
            if (!_80xmlFileExistsAtStart)
            {
                return;
            }

            LoadXmlFiles();

            //look for server info records in 8.0.2 file that match the current machine (the records we want to migrate)

            List<SyncServerInfo> sourceServerInfo80s = _80SyncServerInfoList.Where(p => ConfigStringComparer.AreEqual(p.SiteAddress, _currentMachineName)).ToList();

            if (sourceServerInfo80s == null || sourceServerInfo80s.Count == 0)
            {
                DebugWriter.WriteLine(Categories.ServerInfo, "No valid rows were found within the 8.0.2 XML file. There were no rows where site address equalled current machine name", OutputLevel.L1_Critical);
                return;
            }

            // Reset so the save decision reflects only this run.
            _85FileNeedsToBeSaved = false;

            //add missing records to 8.5 file based on 8.0.2 records found

            for (int i = 0; i < sourceServerInfo80s.Count; i++)
            {
                Process80Record(sourceServerInfo80s[i]);
            }

            if (_85FileNeedsToBeSaved)
            {
                _85SyncServerInfoList.Save(_xmlFileName85, false);
                DebugWriter.WriteLine(Categories.ServerInfo, "Saved changes to 8.5 XML file after migration.", OutputLevel.L1_Critical);
            }
            else
            {
                DebugWriter.WriteLine(Categories.ServerInfo, "Skipping 8.5 XML save as no changes were found during migration.", OutputLevel.L1_Critical);   
            }

            ValidateServerInfo85Rows();
        }

        private static void ValidateServerInfo85Rows()
        {
            StringBuilder warnings = new StringBuilder();

            for (int i = 0; i < _85SyncServerInfoList.Count; i++)
            {
                SyncServerInfo server85 = _85SyncServerInfoList[i];

                if (server85.ServerUrl.ToLower().IndexOf(server85.SiteAddress.ToLower() + ":8732") == -1)
                {
                    warnings.Append(String.Format("Warning [{0}]: <SiteAddress> '{1}' not found in <ServerUrl> '{2}'.", "ServerInfo85.xml", server85.SiteAddress, server85.ServerUrl));
                    warnings.Append("\r\n");
                }

                if (server85.ServerUrl.ToLower().StartsWith("https"))
                {
                    warnings.Append(String.Format("Warning [{0}]: <ServerUrl> '{1}' starts with https.", "ServerInfo85.xml", server85.ServerUrl));
                    warnings.Append("\r\n");
                }
                
                if (server85.RemoteServerUrl.ToLower().IndexOf(server85.RemoteServerName.ToLower() + ":8732") == -1)
                {
                    warnings.Append(String.Format("Warning [{0}]: <RemoteServerName> '{1}' not found in <RemoteServerUrl> '{2}'.", "ServerInfo85.xml", server85.RemoteServerName, server85.RemoteServerUrl));
                    warnings.Append("\r\n");
                }

                if (server85.RemoteServerUrl.ToLower().StartsWith("https"))
                {
                    warnings.Append(String.Format("Warning [{0}]: <RemoteServerUrl> '{1}' starts with https.", "ServerInfo85.xml", server85.RemoteServerUrl));
                    warnings.Append("\r\n");
                }
            }

            if (warnings.Length > 0)
            {
                ConsoleWriter.WriteLine(new[] { Categories.ServerInfo, Categories.Warning }, warnings.ToString());

                JallavikL4EventLogger.Write(warnings.ToString(), System.Diagnostics.EventLogEntryType.Warning);
            }
        }

        /// <summary>
        /// Keeps the first record of each group that matches on the staging flag and six string
        /// fields compared through ConfigStringComparer. The input list is cleared and refilled, so
        /// the caller's list object keeps the result.
        /// </summary>
        private static void RemoveDuplicateRecords(List<SyncServerInfo> records)
        {
            List<SyncServerInfo> uniqueListing = new List<SyncServerInfo>();
            
            for (int i = 0; i < records.Count; i++)
            {
                if (uniqueListing.Count == 0)
                {
                    uniqueListing.Add(records[i]);
                    continue;
                }

                SyncServerInfo duplicate = uniqueListing.Where(p => 
                       p.IsMultisiteStaged == records[i].IsMultisiteStaged
                    && ConfigStringComparer.AreEqual(p.ServerId, records[i].ServerId)
                    && ConfigStringComparer.AreEqual(p.ConnectionInfo, records[i].ConnectionInfo)
                    && ConfigStringComparer.AreEqual(p.SitePath, records[i].SitePath)
                    && ConfigStringComparer.AreEqual(p.SiteAddress, records[i].SiteAddress)
                    && ConfigStringComparer.AreEqual(p.RemoteSiteAddress, records[i].RemoteSiteAddress)
                    && ConfigStringComparer.AreEqual(p.RemoteConnectionInfo, records[i].RemoteConnectionInfo)
                ).FirstOrDefault();

                if (duplicate == null)
                {
                    uniqueListing.Add(records[i]);
                }
            }

            records.Clear();
            records.AddRange(uniqueListing);
        }

        /// <summary>
        /// The partner is another record with the same staging flag, a different ServerId and
        /// crossed connection strings. Example: if this record has ConnectionInfo X and
        /// RemoteConnectionInfo Y, the partner has ConnectionInfo Y and RemoteConnectionInfo X. The
        /// record object from the old list is changed in place and that same object is added to the
        /// new list.
        /// </summary>
        private static void Process80Record(SyncServerInfo sourceServerInfo80)
        {
            if (sourceServerInfo80 == null)
            {
                return;
            }

            //find corresponding ebpos record [need it so we can set 8.5 remote site address properly]

            SyncServerInfo analogFor80Record = _80SyncServerInfoList.Where(p =>
                p.IsMultisiteStaged == sourceServerInfo80.IsMultisiteStaged
                && p.ServerId != sourceServerInfo80.ServerId
                && ConfigStringComparer.AreEqual(p.ConnectionInfo, sourceServerInfo80.RemoteConnectionInfo)
                && ConfigStringComparer.AreEqual(p.RemoteConnectionInfo, sourceServerInfo80.ConnectionInfo)).FirstOrDefault();

            if (analogFor80Record != null)
            {
                sourceServerInfo80.RemoteServerUrl = analogFor80Record.ServerUrl;
                sourceServerInfo80.RemoteServerName = analogFor80Record.SiteAddress;
            }
            else
            {
                DebugWriter.WriteLine(Categories.ServerInfo, "No analog record found for this 8.0.2 record in the 8.0.2 file.", OutputLevel.L1_Critical);   
            }

            //mark this record as "migrated", so that 8.5 knows this is different from other new records

            sourceServerInfo80.Migrated = true;

            ServerUrlParser.MigrateWCFUrlsFrom80To85(sourceServerInfo80);

            // This duplicate check compares ServerId and the site fields exactly and connection
            // strings through ConnStringHelper, unlike RemoveDuplicateRecords. It is made after
            // the URL conversion above, and only when an existing 8.5 file had rows; otherwise the
            // record is always added.
            if (_85xmlFileExistsAtStart && _85SyncServerInfoList.Count > 0)
            {
                SyncServerInfo duplicate = _85SyncServerInfoList.Where(p => 
                       p.IsMultisiteStaged == sourceServerInfo80.IsMultisiteStaged
                    && p.ServerId == sourceServerInfo80.ServerId
                    && ConnStringHelper.AreEqual(p.ConnectionInfo, sourceServerInfo80.ConnectionInfo)
                    && p.SitePath == sourceServerInfo80.SitePath
                    && p.SiteAddress == sourceServerInfo80.SiteAddress
                    && p.RemoteSiteAddress == sourceServerInfo80.RemoteSiteAddress
                    && ConnStringHelper.AreEqual(p.RemoteConnectionInfo, sourceServerInfo80.RemoteConnectionInfo)
                ).FirstOrDefault();

                if (duplicate == null)
                {
                    _85SyncServerInfoList.Add(sourceServerInfo80);
                    _85FileNeedsToBeSaved = true;
                    DebugWriter.WriteLine(Categories.ServerInfo, "Added migrated row to 8.5 list.", OutputLevel.L1_Critical);
                }
                else
                {
                    DebugWriter.WriteLine(Categories.ServerInfo, "Skipping duplicate found for 8.0.2 migrated record in the 8.5 list.", OutputLevel.L1_Critical);    
                }
            }
            else
            {
                _85SyncServerInfoList.Add(sourceServerInfo80);
                _85FileNeedsToBeSaved = true;
                DebugWriter.WriteLine(Categories.ServerInfo, "Added migrated row to 8.5 list.", OutputLevel.L1_Critical);
            }
        }
        
        /// <summary>
        /// When no 8.5 file existed, an empty list is kept in memory and RunMigrationProcess writes
        /// it to _xmlFileName85 only if a record is added.
        /// </summary>
        private static void LoadXmlFiles()
        {
            //load and clear duplicates from records from 8.0.2 ServerInfo.xml
            _80SyncServerInfoList = new SyncServerInfoList(false);
            _80SyncServerInfoList.Load(_xmlFileName80, false, false, (List<SiteConfigurationData>)null);
            RemoveDuplicateRecords(_80SyncServerInfoList);

            //load and clear duplicates from records from 8.5 ServerInfo85.xml
            if (_85xmlFileExistsAtStart)
            {
                _85SyncServerInfoList = new SyncServerInfoList(false);
                _85SyncServerInfoList.Load(_xmlFileName85, false, false, (List<SiteConfigurationData>)null);
                RemoveDuplicateRecords(_85SyncServerInfoList);
            }
            else
            {
                _85SyncServerInfoList = new SyncServerInfoList(false);
            }
        }

        /// <summary>
        /// Read by Migrate before starting; false makes calls return SkippedAsDisabled.
        /// </summary>
        public static bool Enabled
        {
            get { return _enabled; }
            set { _enabled = value; }
        }

        public static bool CurrentlyMigrating
        {
            get { return _migrating; }
        }

        public static bool MigrationProcessCompleted
        {
            get { return _migrated; }
        }

        /// <summary>
        /// Result of Migrate: values 2 to 5 come from the file and config checks, 6 to 8 from the
        /// guards at its start, and 1 from an exception.
        /// </summary>
        public enum ExecutionStatus : int
        {
            Unknown = 0,
            ExitedExecutionWithError = 1,
            SkippedActualMigrationAs80FileAbsent = 2,
            CompletedActualMigrationWith85FileAbsentAtStart = 3,
            CompletedActualMigrationWithConfigDrivenRun = 4,
            SkippedActualMigrationAsConfigDrivenRunDisabled = 5,
            SkippedAsMigratingCurrently = 6,
            SkippedAsCompletedRunPreviously = 7,
            SkippedAsDisabled = 8
        }
    }
}
