/*
 * Removes from a server info XML file each record whose local and remote connection strings both
 * fail to match any connection string from the CMS configuration, and saves the file only if
 * something was removed. Clean is the entry point. It runs once per process unless
 * ResetCleanedFlagForTest clears _cleaned. It fetches and caches the valid list through
 * GetCMSConnectionStringsDelegate, and calls RunCleanerProcess only when the file exists.
 * RunCleanerProcess loads the file into the shared static list, passes each record to
 * Process85Record from last to first, and then saves. All state is static, so every caller shares
 * one file path, one cache and one set of flags.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.FileSync.Common
{
    public class ServerInfoFileCleaner
    {
        /// <summary>
        /// Set while a clean is in progress; a second caller that arrives during that time waits on
        /// it instead of starting another pass.
        /// </summary>
        private static bool _cleaning = false;
        /// <summary>
        /// Set in Clean's finally block after any attempt, including early skips and failures, so
        /// later calls return at once.
        /// </summary>
        private static bool _cleaned = false;
        private static bool _enabled = true;

        /// <summary>
        /// The file lives under the root of the drive holding the executing assembly plus "sync\";
        /// for an assembly on C:\ this gives C:\sync\ServerInfo85.XML.
        /// </summary>
        private static string _pathRoot = Path.GetPathRoot(Assembly.GetExecutingAssembly().Location) + "sync\\";
        private static string _xmlFileName85 = _pathRoot + "ServerInfo85.XML";
        /// <summary>
        /// When ChangePathRoot sets this, RunCleanerProcess saves here instead of overwriting the
        /// input file.
        /// </summary>
        private static string _outputFileNameForTest = null;

        private static bool _85xmlFileExistsAtStart = false;

        private static bool _85FileNeedsToBeSaved = false;
        /// <summary>
        /// Filled by LoadXmlFile, edited in place by Process85Record and exposed through
        /// InnerSyncServerInfoList.
        /// </summary>
        private static SyncServerInfoList _85SyncServerInfoList = null;

        private static IReadCMSConfigInfo _cmsReadInfo = null;
        /// <summary>
        /// False when the static constructor could not build the reader; Clean then returns without
        /// doing anything.
        /// </summary>
        private static bool _cmsReadInfoInstantiated = false;

        /// <summary>
        /// Cache of valid connection strings; Process85Record reads it directly, and Clean makes
        /// sure it is non-empty before any record is processed.
        /// </summary>
        private static List<ConnectionStringSettings> _validJallavikConnectionStringList = null;
        /// <summary>
        /// Public and assignable; Clean calls this delegate rather than the private method, so
        /// assigning another function changes where the valid list comes from.
        /// </summary>
        public static Func<List<ConnectionStringSettings>> GetCMSConnectionStringsDelegate = () => _cmsReadInfo.GetCMSConnectionStrings();

        /// <summary>
        /// Runs once before the class is first used; a failure is only written to the console and
        /// leaves Clean unable to clean.
        /// </summary>
        static ServerInfoFileCleaner()
        {
            try
            {
                DebugWriter.WriteLine("info", "Going to create an instance of ReadCMSConfigInfo.", 2);
                _cmsReadInfo = new ReadCMSConfigInfo();
                _cmsReadInfoInstantiated = true;
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
                _cmsReadInfoInstantiated = false;
            }
        }

        // For testing.
        public static void ResetValidJallavikConnectionStringsForTest()
        {
            // Clearing instead of nulling keeps the same list object, and Clean's empty check then
            // fetches a fresh list on its next pass.
            if (_validJallavikConnectionStringList != null && _validJallavikConnectionStringList.Count > 0)
            {
                _validJallavikConnectionStringList.Clear();
            }
        }

        // For testing
        public static void ChangePathRoot(string root, string inputFileName, string outputFileName)
        {
            // The root is concatenated as is, so it needs a trailing separator: root "D:\t\" with
            // input "in" and output "out" gives D:\t\in.XML and D:\t\out.XML.
            ServerInfoFileCleaner._pathRoot = root;
            ServerInfoFileCleaner._xmlFileName85 = ServerInfoFileCleaner._pathRoot + inputFileName + ".XML";
            ServerInfoFileCleaner._outputFileNameForTest = ServerInfoFileCleaner._pathRoot + outputFileName + ".XML";
        }

        // For tests.
        public static void ResetCleanedFlagForTest()
        {
            // Lets Clean run again; the cached connection string list is left as it is.
            _cleaned = false;
        }

        private static List<ConnectionStringSettings> GetCMSConnectionStrings()
        {
            return _cmsReadInfo.GetCMSConnectionStrings();
        }

        /// This method is only called once.
        public static void Clean()
        {
            if (_cleaned)
            {
                return;
            }

            if (!_enabled)
            {
                return;
            }

            if (!_cmsReadInfoInstantiated)
            {
                return;
            }

            // A caller that finds a clean already running records this, waits in 500 ms steps
            // until _cleaning drops, and then returns, since the other pass has done the work.
            bool inTheMiddleOfCleaning = false;
            if (_cleaning)
            {
                inTheMiddleOfCleaning = true;
            }

            // This triggers the caller methods to enter a sleep loop.
            while (_cleaning)
            {
                Thread.Sleep(500);
            }

            if (inTheMiddleOfCleaning)
            {
                // Return now that clean is done; no need to continue the clean procedure.
                return;
            }

            try
            {
                // Set inside try so the finally block always clears it, even when fetching the
                // list or cleaning throws.
                _cleaning = true;

                // The cached list is kept between calls and fetched again only when it is null or
                // empty; ResetValidJallavikConnectionStringsForTest clears it so the delegate runs
                // again.
                if (_validJallavikConnectionStringList == null || _validJallavikConnectionStringList.Count == 0)
                {
                    _validJallavikConnectionStringList = ServerInfoFileCleaner.GetCMSConnectionStringsDelegate();
                }

                // With no valid connection strings every record would look invalid, so the clean
                // is skipped; this return still runs the finally block and marks the class as
                // cleaned.
                if (_validJallavikConnectionStringList == null || _validJallavikConnectionStringList.Count == 0)
                {
                    DebugWriter.WriteLine("serverinfo", "Skipping 8.5 server info clean as connectionStringList is NULL or EMPTY.");
                    return;
                }

                // 8.5 file.

                _85xmlFileExistsAtStart = File.Exists(_xmlFileName85);

                if (_85xmlFileExistsAtStart)
                {
                    DebugWriter.WriteLine("serverinfo", "Starting 8.5 server info clean as 8.5 file exists.");
                    ServerInfoFileCleaner.RunCleanerProcess();
                }
                else
                {
                    DebugWriter.WriteLine("serverinfo", "Skipping 8.5 server info clean as 8.5 files does not exist.");
                }
            }
            catch (Exception e)
            {
                // Exceptions from loading, matching or saving are written to the console and not
                // rethrown; the file stays unchanged when the failure comes before Save.
                ConsoleWriter.WriteLine(e);
            }
            finally
            {
                _cleaning = false;
                _cleaned = true;
            }
        }

        private static void RunCleanerProcess()
        {
            if (_85xmlFileExistsAtStart == false)
            {
                return;
            }

            LoadXmlFile();

            // Reset before the loop so that a save follows only removals made in this pass.
            _85FileNeedsToBeSaved = false;

            // Walks from the last record to the first so that RemoveAt in Process85Record only
            // shifts records already visited: with three records, removing index 2 leaves indexes
            // 0 and 1 in place.
            for (int tableIndex = (_85SyncServerInfoList.Count - 1); tableIndex > -1; tableIndex--)
            {
                Process85Record(_85SyncServerInfoList[tableIndex], tableIndex);
            }

            if (_85FileNeedsToBeSaved)
            {
                if (string.IsNullOrEmpty(_outputFileNameForTest))
                {
                    _85SyncServerInfoList.Save(_xmlFileName85);
                }
                else
                {
                    _85SyncServerInfoList.Save(_outputFileNameForTest);
                }
                DebugWriter.WriteLine("serverinfo", "Saved changes to 8.5 XML file after cleanup.");
            }
            else
            {
                DebugWriter.WriteLine("serverinfo", "Skipping 8.5 XML save as no changes were found during cleanup.");
            }
        }

        private static void LoadXmlFile()
        {
            _85SyncServerInfoList = new SyncServerInfoList();
            _85SyncServerInfoList.Load(_xmlFileName85);
        }

        private static void Process85Record(SyncServerInfo record, int rowIndex)
        {
            // Null entries are skipped and stay in the list.
            if (record == null)
            {
                return;
            }
            // RecordHasAtLeastOneConnStringThatMatchesJallavikSite
            bool foundAMatch = false;

            // A record is kept if either its local or its remote connection string matches any
            // valid string; the loop does not stop at the first match.
            for (int x = 0; x < ServerInfoFileCleaner._validJallavikConnectionStringList.Count; x++)
            {
                if (ConnStringHelper.AreEqual(record.ConnectionInfo, ServerInfoFileCleaner._validJallavikConnectionStringList[x].ConnectionString))
                {
                    foundAMatch = true;
                }

                if (ConnStringHelper.AreEqual(record.RemoteConnectionInfo, ServerInfoFileCleaner._validJallavikConnectionStringList[x].ConnectionString))
                {
                    foundAMatch = true;
                }
            }

            if (!foundAMatch)
            {
                string logMessage = string.Format("Removing server info record because both connection strings within it do not point to a valid Jallavik site installed in the IIS. Record Details: \r\n\r\n {0}", StateExtractor.GetPropertyValues(record, 1000, 1));
                DebugWriter.WriteLine(WriterCategories.Join("warning", "serverinfo"), logMessage);

                JallavikL4EventLogger.Write(logMessage, EventLogEntryType.Warning);
                // Removing by the index passed in is correct here because the caller iterates
                // backwards.
                ServerInfoFileCleaner._85SyncServerInfoList.RemoveAt(rowIndex);
                _85FileNeedsToBeSaved = true;
            }
        }

        /// <summary>
        /// Null until RunCleanerProcess has loaded the file.
        /// </summary>
        public static SyncServerInfoList InnerSyncServerInfoList
        {
            get
            {
                return _85SyncServerInfoList;
            }
        }
    }
}
