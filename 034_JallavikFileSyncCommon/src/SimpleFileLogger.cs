/*
 * Buffers log text in memory and appends it in batches to a daily, size-capped file. Write,
 * WriteStatus and WriteDuration only append to a shared StringBuilder under a lock. WriteToDisk,
 * called directly or through FlushToLogFile, drains that buffer, picks the file name with
 * CreateFileName, and lets Initialize create the folder and file and prune old files. It then
 * appends the batch under a second lock. File names hold a host or fixed name, process id, user,
 * UTC date and a rollover index, and a file is reused until it reaches 20 MB.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;

namespace Jallavik.FileSync.Common
{
    public class SimpleFileLogger
    {
        /// <summary>
        /// Shared by all writers. Guarded by _messageBufferSyncLock for every append, read and
        /// drain.
        /// </summary>
        private static StringBuilder _messageBuffer = new System.Text.StringBuilder();
        private static object _messageBufferSyncLock = new object();

        /// <summary>
        /// Default log folder is a "log" subfolder beside the assembly, ending in a backslash so
        /// the template can concatenate it directly.
        /// </summary>
        private static string _folderName = Path.GetDirectoryName(@Assembly.GetExecutingAssembly().Location) + "\\log\\";
        private static string _logFilePrefix = ".winservice";
        /// <summary>
        /// Built during type initialization with the default folder beside the assembly, and rebuilt
        /// by the static constructor when a configured folder is used. Placeholders are process id,
        /// user name, UTC date and rollover index.
        /// </summary>
        private static string _fileTempateName = LogFolderName + GetValidFileName() + _logFilePrefix + ".{0}.{1}.{2}.{3}.log";
        private static string _fileName = "";
        private static int _fileNameIndex = 1;
        private static bool _flushing = false;
        private static bool _initializing = false;
        private static bool _writingToDisk = false;
        private static object _fileWriterSyncLock = new object();
        private static Process _currentProcess = System.Diagnostics.Process.GetCurrentProcess();
        /// <summary>
        /// Keyed by lowercased path, so repeated size checks refresh one FileInfo per file instead
        /// of creating a new one.
        /// </summary>
        private static ConcurrentDictionary<string, FileInfo> _fileInfoLookUp = new ConcurrentDictionary<string, FileInfo>();

        /// <summary>
        /// Setup is skipped when the process name starts with "devenv". A configured folder is used
        /// only if it already exists, and the template is then rebuilt with Path.Combine. Any
        /// exception is swallowed, so a failure here leaves the defaults rather than breaking type
        /// initialization.
        /// </summary>
        static SimpleFileLogger()
        {
            try
            {
                System.Diagnostics.Process process = System.Diagnostics.Process.GetCurrentProcess();
                if (process != null && process.ProcessName.ToLower().StartsWith("devenv"))
                {
                    return;
                }

                if (!string.IsNullOrEmpty(CommonConfig.LogFolder()) && Directory.Exists(CommonConfig.LogFolder()))
                {
                    _folderName = CommonConfig.LogFolder();
                    _fileTempateName = Path.Combine(LogFolderName, GetValidFileName() + _logFilePrefix + ".{0}.{1}.{2}.{3}.log");
                }

                _fileName = CreateFileName();
                Initialize();
            }
            catch
            { }
        }

        static string GetValidFileName()
        {
            if (CommonConfig.UseServerNameInLogFileName())
            {
                // Characters not allowed in Windows file names, plus spaces, become "-", so a host
                // "build server" yields "build-server".
                var invalidFileNameString = Dns.GetHostName().Replace("<", "-");

                invalidFileNameString = invalidFileNameString.Replace(">", "-");
                invalidFileNameString = invalidFileNameString.Replace(":", "-");
                invalidFileNameString = invalidFileNameString.Replace("\"", "-");
                invalidFileNameString = invalidFileNameString.Replace("/", "-");
                invalidFileNameString = invalidFileNameString.Replace("\\", "-");
                invalidFileNameString = invalidFileNameString.Replace("|", "-");
                invalidFileNameString = invalidFileNameString.Replace("?", "-");
                invalidFileNameString = invalidFileNameString.Replace("*", "-");
                invalidFileNameString = invalidFileNameString.Replace(" ", "-");

                return invalidFileNameString;
            }

            return "jallavik";
        }

        /// <summary>
        /// Returns true when the file does not exist yet, or when its refreshed length is below
        /// 20971520 bytes (20 × 1024 × 1024). Refresh is needed because a cached FileInfo keeps the
        /// length it read earlier.
        /// </summary>
        static bool CanUseFileName(string initialFileName)
        {
            if (File.Exists(initialFileName))
            {
                FileInfo logFileInfo = null;
                if (_fileInfoLookUp.TryGetValue(initialFileName.ToLower(), out logFileInfo) == true)
                {
                    logFileInfo.Refresh();
                }
                else
                {
                    logFileInfo = new FileInfo(initialFileName);
                    _fileInfoLookUp.AddOrUpdate(initialFileName.ToLower(), logFileInfo, (key, oldValue) => logFileInfo);
                }

                if (logFileInfo != null && logFileInfo.Length < 20971520) // 20MB
                {
                    return true;
                }
            }
            else
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Tries index 1, then _fileNameIndex when it differs from 1, then counts upward. For
        /// example, if files .1 and .2 are both full, index 1 fails, the middle check is skipped,
        /// and recursion tries 2 and then 3, returning .3. Because the UTC date is in the name,
        /// each new day starts again at index 1.
        /// </summary>
        static string CreateFileName()
        {
            var fileName = GetFileName(1);

            if (CanUseFileName(fileName))
            {
                return fileName;
            }

            if (_fileNameIndex != 1)
            {
                fileName = GetFileName(_fileNameIndex);

                if (CanUseFileName(fileName))
                {
                    return fileName;
                }
            }

            return RecursiveCreateFileName(_fileNameIndex + 1);
        }

        static string RecursiveCreateFileName(int index)
        {
            var fileName = GetFileName(index);

            if (CanUseFileName(fileName))
            {
                return fileName;
            }

            return RecursiveCreateFileName(index + 1);
        }

        static string GetFileName(int index)
        {
            string path = null;

            if (_currentProcess != null)
            {
                // The placeholders are filled with the process id, user name, UTC date and index;
                // "0" replaces the id when no process object was obtained.
                path = string.Format(_fileTempateName, _currentProcess.Id, Environment.UserName, DateTime.UtcNow.ToString("MM.dd.yyyy"), index);
            }
            else
            {
                path = string.Format(_fileTempateName, "0", Environment.UserName, DateTime.UtcNow.ToString("MM.dd.yyyy"), index);
            }

            return path;
        }

        public static bool FlushingToLogFile()
        {
            return _flushing;
        }

        /// <summary>
        /// A call made while the flag is set returns at once. Exceptions from WriteToDisk are
        /// swallowed, and the flag is cleared in finally, so one failure does not block later
        /// flushes.
        /// </summary>
        public static void FlushToLogFile()
        {
            if (_flushing)
            {
                return;
            }

            try
            {
                _flushing = true;
                WriteToDisk();
            }
            catch
            { }
            finally
            {
                _flushing = false;
            }
        }

        public static void WaitForLogToComplete()
        {
            // Only sleeps four seconds; it does not check whether a flush is pending or running.
            Thread.Sleep(4000);
        }

        /// <summary>
        /// Runs its work only when the current file does not exist yet, so pruning happens once per
        /// new file. The flag makes a nested call return immediately.
        /// </summary>
        static void Initialize()
        {
            if (_initializing)
            {
                return;
            }

            _initializing = true;

            try
            {
                if (!Directory.Exists(_folderName))
                {
                    Directory.CreateDirectory(_folderName);
                }

                if (!File.Exists(_fileName))
                {
                    lock (_fileWriterSyncLock)
                    {
                        DirectoryInfo di = new DirectoryInfo(_folderName);
                        // Matches every file with this name and prefix in the folder, across
                        // process ids, users and dates, newest creation time first.
                        var logFiles = di.GetFiles(GetValidFileName() + _logFilePrefix + "*", SearchOption.TopDirectoryOnly).OrderByDescending(f => f.CreationTime);
                        if (logFiles.Count() >= CommonConfig.MaximumRolloverLogFile())
                        {
                            // Keeps the newest Maximum − 1 files, so the file created next brings
                            // the count back to the maximum. With a maximum of 5 and 7 files
                            // present, 4 are kept and 3 deleted.
                            var xLogFiles = logFiles.Skip(CommonConfig.MaximumRolloverLogFile() - 1);
                            foreach (var xLogFile in xLogFiles)
                            {
                                xLogFile.Delete();
                            }
                        }

                        using (StreamWriter writer = File.CreateText(_fileName))
                        {
                            try
                            {
                                writer.WriteLine("Started Log");
                            }
                            finally
                            {
                                writer.Flush();
                                writer.Close();
                            }
                        }
                    }
                }
            }
            finally
            {
                _initializing = false;
            }
        }

        public static void WriteDuration(string methodName, string message, TimeSpan span)
        {
            WriteDuration(methodName + "|" + message, span);
        }

        public static void WriteDuration(string message, TimeSpan span)
        {
            // For example, "Sync|done" with 12.5 ms gives "Sync|done. Duration is: 12.5 ms." on
            // its own line.
            Write(message + ". Duration is: " + span.TotalMilliseconds + " ms.");
        }

        public static void Write(string methodName, string message)
        {
            Write(methodName + "|" + message);
        }

        public static void Write(string message)
        {
            lock (_messageBufferSyncLock)
            {
                _messageBuffer.Append(message + "\r\n");
            }
        }

        /// <summary>
        /// No line break is added, so consecutive status pieces join on one line until a Write ends
        /// it.
        /// </summary>
        public static void WriteStatus(string message)
        {
            lock (_messageBufferSyncLock)
            {
                _messageBuffer.Append(message);
            }
        }

        public static string GetCurrentLogFileName()
        {
            // Recomputed on each call, so after a day change or size rollover it can differ from
            // the file the last batch went to.
            return CreateFileName();
        }

        public static string GetPreviousLogFileName()
        {
            if (_currentProcess != null)
            {
                // Only the index-1 file of the previous UTC day is named; later rollover files of
                // that day are not considered.
                return string.Format(_fileTempateName, _currentProcess.Id, Environment.UserName, DateTime.UtcNow.AddDays(-1).ToString("MM.dd.yyyy"), "1");
            }

            return string.Format(_fileTempateName, "0", Environment.UserName, DateTime.UtcNow.AddDays(-1).ToString("MM.dd.yyyy"), "1");
        }

        public static bool HaveAnythingToFlush()
        {
            lock (_messageBufferSyncLock)
            {
                return (_messageBuffer != null && _messageBuffer.Length > 0);
            }
        }

        public static bool WritingToDisk()
        {
            return _writingToDisk;
        }

        public static void WriteToDisk()
        {
            if (_writingToDisk)
            {
                return;
            }

            _writingToDisk = true;

            try
            {
                string outputString = "";

                // The buffer is copied and cleared in one locked step, so writers can keep
                // appending while the file I/O runs outside this lock.
                lock (_messageBufferSyncLock)
                {
                    outputString = _messageBuffer.ToString();
                    int trimLength = outputString.Length;
                    _messageBuffer.Remove(0, trimLength);
                }

                // An empty buffer returns before any file name is computed or the disk is touched.
                if (string.IsNullOrEmpty(outputString))
                {
                    return;
                }

                // The name is chosen again for each batch, so date changes and the 20 MB limit
                // take effect between batches.
                _fileName = CreateFileName();
                Initialize();

                lock (_fileWriterSyncLock)
                {
                    // The file is opened in append mode; the batch already ends in CRLF from
                    // Write, and WriteLine adds one more line break after it.
                    using (StreamWriter writer = new StreamWriter(_fileName, true))
                    {
                        try
                        {
                            writer.WriteLine(outputString);
                        }
                        finally
                        {
                            writer.Flush();
                            writer.Close();
                        }
                    }
                }
            }
            finally
            {
                _writingToDisk = false;
            }
        }

        public static string LogFolderName
        {
            get
            {
                return _folderName;
            }
        }
    }
}
