/*
 *** THIS CLASS HANDLES THE CASE WHERE THE 8.5 SERVER INFO XML FILE CONTAINS
 *** A RECORD THAT POINTS TO A SITE (BY ITS CONNECTION STRING) THAT WAS UNINSTALLED 
 *** WITHOUT ESYNC BEING RUN AFTER IT WAS INSTALLED. SUCH RECORDS ARE REMOVED.
*/
using System.Diagnostics;
using System.IO;
using System.Reflection;
namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Removes from a cached 8.5 server info list every record whose local or remote connection
    /// string equals a given one and writes the list back; all state is static and shared by every
    /// caller.
    /// </summary>
    public static class ServerInfoRowCleaner
    {
        /// <summary>
        /// Defaults to a 'sync' folder at the root of the drive holding this assembly, so an
        /// assembly under 'C:\app\' gives 'C:\sync\'. It is declared before _xmlFileName85 because
        /// static initializers run in textual order and that field is built from it.
        /// </summary>
        private static string _pathRoot = Path.GetPathRoot(Assembly.GetExecutingAssembly().Location) + @"sync\";
        /// <summary>
        /// Parts are joined by plain concatenation, so root must end with a path separator: root
        /// 'D:\t\' and input 'In' give 'D:\t\In.XML'. A list loaded earlier is not cleared here and
        /// stays in use unless it is empty.
        /// </summary>
        public static void ChangePathRoot(string root, string inputFileName, string outputFileName)
        {
            _pathRoot = root;
            _xmlFileName85 = _pathRoot + inputFileName + ".XML";
            _outputFileNameForTest = _pathRoot + outputFileName + ".XML";
        }
        public static void Clean(string connectionString)
        {
            // The lock serializes load, removal and save, since the list and file paths are shared
            // static state.
            lock (_cleanSyncLock)
            {
                _85xmlFileExistsAtStart = File.Exists(_xmlFileName85);
                if ( ! _85xmlFileExistsAtStart)
                {
                    return;
                }
                // The file is read only when no list is held or it is empty; otherwise later calls
                // work on the in-memory copy and do not reread the disk.
                if (_85SyncServerInfoList == null || _85SyncServerInfoList.Count == 0)
                {
                    _85SyncServerInfoList = new SyncServerInfoList(false);
                    _85SyncServerInfoList.Load(_xmlFileName85, false, false);
                }
                bool hasChanges = false;
                // Walking backwards keeps the indexes of records not yet visited valid after
                // RemoveAt.
                for (int i = _85SyncServerInfoList.Count - 1; i > -1; i--)
                {
                    if (ConnStringHelper.AreEqual(connectionString, _85SyncServerInfoList[i].ConnectionInfo) ||
                        ConnStringHelper.AreEqual(connectionString, _85SyncServerInfoList[i].RemoteConnectionInfo))
                    {
                        string m = string.Format( "Removing server info record because one of the connection strings within it points to an Jallavik site "  +
                                                  "for which eSync was never run after install. This is an old record from an uninstalled site. "        +
                                                  "Record Details: \r\n\r\n {0}", StateExtractor.GetPropertyValues(_85SyncServerInfoList[i], 1000, 1));
                        DebugWriter.WriteLine(WriterCategories.Join("warning", "serverinfo"), m, 1);
                        JallavikL4EventLogger.Write(m, EventLogEntryType.Warning);
                        _85SyncServerInfoList.RemoveAt(i);
                        hasChanges = true;
                    }
                }
                // The file is written only when a record was removed, and to the test output file
                // instead of the source when ChangePathRoot set one.
                if (hasChanges)
                {
                    if (string.IsNullOrEmpty(_outputFileNameForTest))
                    {
                        _85SyncServerInfoList.Save(_xmlFileName85, false);
                    }
                    else
                    {
                        _85SyncServerInfoList.Save(_outputFileNameForTest, false);
                    }
                    DebugWriter.WriteLine("serverinfo", "Saved changes to 8.5 server info XML file after cleanup.", 1);
                }
            }
        }
        /// <summary>
        /// Null until Clean has found the file and loaded it.
        /// </summary>
        public static SyncServerInfoList InnerSyncServerInfoList
        {
            get
            {
                return _85SyncServerInfoList;
            }
        }
        private static string _xmlFileName85 = _pathRoot + @"ServerInfo85.XML";
        private static string _outputFileNameForTest = null;
        private static bool _85xmlFileExistsAtStart = false;
        private static SyncServerInfoList _85SyncServerInfoList = null; 
        private static object _cleanSyncLock = new object();
    }
}
