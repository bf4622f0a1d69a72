using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Web;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// This class keeps method call details in memory
    /// and dumps them to a file in the log folder on request.
    /// </summary>
    public static class PersistentErrorDumpStorage
    {
        /// <summary>
        /// This variable tells whether the error dump has been initialized.
        /// </summary>
        private static bool _initialized = false;        

        /// <summary>
        /// This variable holds the in-memory error dump.
        /// </summary>
        private static MemoryErrorDump _errorDump = null;

        /// <summary>
        /// This variable tells whether a save is in progress.
        /// </summary>
        private static Boolean _savingState = false;

        /// <summary>
        /// This variable is used to define a lock for synchronization purposes. 
        /// </summary>
        private static object _saveSyncLock = new Object();



        /// <summary>
        /// This constructor initializes the memory error dump.
        /// </summary>
        static PersistentErrorDumpStorage()
        {
            // The static constructor runs Initialize before any member is used, so the dump exists
            // before the first AddMethodParamInfo call.
            Initialize();
        }

        /// <summary>
        /// This method initializes the memory error dump once.
        /// </summary>
        public static void Initialize()
        {
            // Initialize is public and can be called again; this flag keeps the first dump and the
            // calls it has recorded instead of replacing them.
            if (_initialized)
                return;

            _errorDump = new MemoryErrorDump();
            _errorDump.Initialize();
            _initialized = true;
        }        

        /// <summary>
        /// This method serializes the memory error dump to a file in the log folder.
        /// </summary>
        public static void Save()
        {
            // Waits in half-second steps while another Save is running, so a caller blocks until
            // that save ends rather than skipping its own.
            while (_savingState)
            {
                Thread.Sleep(500);
            }

            if (_errorDump != null)
            {
                _savingState = true;

                try
                {
                    lock (_saveSyncLock)
                    {
                        // The dump goes to a temporary file first. The main dump file is replaced
                        // only when that write produced a file, so a failed write leaves the
                        // previous dump in place.
                        ObjectSerializer.SerializeToBinaryFile<MemoryErrorDump>(SimpleFileLogger.LogFolderName + "MemoryLogDump_temp.debug", _errorDump, true);

                        if (File.Exists(SimpleFileLogger.LogFolderName + "MemoryLogDump_temp.debug"))
                        {
                            // Overwrite is true so the copy replaces the dump left by an earlier
                            // save.
                            File.Copy(SimpleFileLogger.LogFolderName + "MemoryLogDump_temp.debug", SimpleFileLogger.LogFolderName + "MemoryLogDump.debug", true);
                            File.Delete(SimpleFileLogger.LogFolderName + "MemoryLogDump_temp.debug");
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Save failures are only printed to the console and never reach the caller.
                    Console.WriteLine(ex.ToString());
                }
                finally
                {
                    // Cleared in finally so that a failed write does not keep later Save calls
                    // waiting.
                    _savingState = false;
                }
            }
        }

        /// <summary>
        /// Records one method call in the dump; the call is dropped if the dump has not been
        /// created.
        /// </summary>
        public static void AddMethodParamInfo(MethodParamInfo info)
        {
            if (_errorDump != null)
                _errorDump.AddMethodParamInfo(info);
        }

        /// <summary>
        /// This class holds the recorded method call details in memory.
        /// </summary>
        [Serializable]
        public class MemoryErrorDump
        {
            /// <summary>
            /// Being static, this one lock is shared by every dump instance.
            /// </summary>
            [NonSerialized]
            static object _methodParamInfoListSyncLock = new object();

            private Dictionary<Guid, MethodParamInfo> _methodParamInfoList = new Dictionary<Guid, MethodParamInfo>();


            public MemoryErrorDump()
            {
                Initialize();
            }

            internal void Initialize()
            {
                // Binary deserialization does not run field initializers or the constructor, so a
                // reloaded dump can have a null list here; this recreates it empty.
                if (_methodParamInfoList == null)
                {
                    lock (_methodParamInfoListSyncLock)
                    {
                        _methodParamInfoList = new Dictionary<Guid, MethodParamInfo>();
                    }
                }
            }

            public Dictionary<Guid, MethodParamInfo>.Enumerator GetEnumerator()
            {
                return _methodParamInfoList.GetEnumerator();
            }

            /// <summary>
            /// Returns a deep copy so the caller can change it without touching the stored record.
            /// Returns null when the key is missing or maps to null.
            /// </summary>
            public MethodParamInfo GetItemCopy(Guid key)
            {
                lock (_methodParamInfoListSyncLock)
                {
                    if (!_methodParamInfoList.ContainsKey(key))
                        return null;

                    MethodParamInfo value = _methodParamInfoList[key];

                    if (value == null)
                        return null;

                    return value.Clone();
                }
            }

            public void AddMethodParamInfo(MethodParamInfo info)
            {
                // Calls with an empty identifier are ignored. Dictionary.Add throws on an
                // identifier that is already present.
                if (info.Identifier == Guid.Empty)
                    return;

                lock (_methodParamInfoListSyncLock)
                {
                    _methodParamInfoList.Add(info.Identifier, info);
                }
            }
        }

        [Serializable]
        public class MethodParamInfo
        {
            public Guid Identifier { get; set; }
            public string MethodName { get; set; }
            public object[] ParameterValues { get; set; }
            public List<string> ParameterNames { get; set; }

            public MethodParamInfo()
            {
            }

            /// <summary>
            /// The copy is made through serialization, so ParameterValues must hold serializable
            /// objects.
            /// </summary>
            public MethodParamInfo Clone()
            {
                return ObjectSerializer.DeepClone(this);
            }
        }
    }
}
