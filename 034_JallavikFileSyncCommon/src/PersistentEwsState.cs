/*
 * Holds three pieces of service state that are loaded once from binary files and written back on
 * request. The static constructor runs Initialize, which deserializes each state from its fixed
 * file name and then calls that state's own Initialize. Stop writes all three back. Each state has
 * its own lock object, so a write of one file never waits on a write of another. Callers reach the
 * loaded objects through read-only properties that return the shared instances.
 */
using System;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// This class maintains the persisted service state when the service is running.
    /// </summary>
    public static class PersistentEwsState
    {
        /// <summary>
        /// The same name is used for loading and saving, so changing it means previously saved
        /// knowledge state is no longer found at startup.
        /// </summary>
        private const String _fileSyncKnowledgeStateFileName = "EWSState.critical";

        private const String _tempFileStateFileName = "TempFileState.cache";

        private const String _fileSyncTimeStampFixStateFileName = "FileSyncTimeStampFixState.cache";

        /// <summary>
        /// This variable tells whether the state has been initialized.
        /// </summary>
        private static bool _initialized = false;

        /// <summary>
        /// Stays null until Initialize loads it, and stays null if an earlier load step throws; the
        /// getter then returns null.
        /// </summary>
        private static EWSState _fileSyncKnowledgeState = null;

        /// <summary>
        /// Only concurrent writes of the knowledge state file wait on this lock; the other two
        /// files use their own locks.
        /// </summary>
        private static Object _saveFileSyncKnowledgeStateSyncLock = new Object();

        private static TempFileState _tempFileState = null;

        private static Object _saveTempFileStateSyncLock = new Object();

        private static FileSyncTimeStampFixState _fileSyncTimeStampFixState = null;

        private static Object _saveFileSyncTimeStampFixStateSyncLock = new Object();

        /// <summary>
        /// This constructor loads the service state from file.
        /// </summary>
        static PersistentEwsState()
        {
            // Runs before the first use of any member, so every property and save method sees
            // whatever Initialize managed to load.
            Initialize();
        }

        /// <summary>
        /// This method de-serializes the service state from files once.
        /// </summary>
        public static void Initialize()
        {
            // After the first run this returns at once even if loading failed, because the finally
            // block sets the flag in either case.
            if (_initialized)
                return;

            try
            {
                // The loads run in a fixed order inside one try, so an exception here leaves this
                // state and the two after it unloaded.
                _fileSyncKnowledgeState = ObjectSerializer.DeSerializeObjectFromBinaryFile<EWSState>(_fileSyncKnowledgeStateFileName, false);
                _fileSyncKnowledgeState.Initialize();

                _tempFileState = ObjectSerializer.DeSerializeObjectFromBinaryFile<TempFileState>(_tempFileStateFileName, false);
                _tempFileState.Initialize();

                _fileSyncTimeStampFixState = ObjectSerializer.DeSerializeObjectFromBinaryFile<FileSyncTimeStampFixState>(_fileSyncTimeStampFixStateFileName, false);
                _fileSyncTimeStampFixState.Initialize();                
            }
            catch (Exception ex)
            {
                // The exception is only written out and not rethrown, so the service keeps running
                // with any states that failed to load left null.
                ConsoleWriter.WriteLine(ex);
            }
            finally
            {
                _initialized = true;
                // Being in finally, this message is written even when loading threw.
                ConsoleWriter.WriteLine("info", "De-Serialized & Initialized service state from file.", 1);
            }
        }

        /// <summary>
        /// This method flushes all the service state to serialized files.
        /// </summary>
        public static void Stop()
        {
            // Each save method catches its own exceptions, so a failure writing one file does not
            // stop the remaining files from being written.
            SaveFileSyncKnowledgeState();
            SaveTempFileState();
            SaveFileSyncTimeStampFixState();
        }

        public static void SaveFileSyncKnowledgeState()
        {
            try
            {
                // The file is rewritten only when something has set Changed, which avoids
                // rewriting an unchanged knowledge state on every call.
                if (_fileSyncKnowledgeState != null && _fileSyncKnowledgeState.Changed)
                {
                    try
                    {
                        lock (_saveFileSyncKnowledgeStateSyncLock)
                            ObjectSerializer.SerializeToBinaryFile<EWSState>(_fileSyncKnowledgeStateFileName, _fileSyncKnowledgeState, false);
                    }
                    finally
                    {
                        // Changed is reset even when the write throws, so later calls skip saving
                        // until something sets Changed again.
                        _fileSyncKnowledgeState.Changed = false;
                    }
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        public static void SaveTempFileState()
        {
            try
            {
                // Unlike the knowledge state, there is no Changed check here, so the file is
                // rewritten on every call while the state is loaded.
                if (_tempFileState != null)
                {
                    lock (_saveTempFileStateSyncLock)
                        ObjectSerializer.SerializeToBinaryFile<TempFileState>(_tempFileStateFileName, _tempFileState, false);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        public static void SaveFileSyncTimeStampFixState()
        {
            try
            {
                // Same rule as the temp file state: this state is written whenever it is non-null.
                if (_fileSyncTimeStampFixState != null)
                {
                    lock (_saveFileSyncTimeStampFixStateSyncLock)
                        ObjectSerializer.SerializeToBinaryFile<FileSyncTimeStampFixState>(_fileSyncTimeStampFixStateFileName, _fileSyncTimeStampFixState, false);
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Returns the shared loaded object, or null if loading did not reach it.
        /// </summary>
        public static EWSState FileSyncKnowledgeState
        {
            get { return _fileSyncKnowledgeState; }
        }

        public static TempFileState TempFileDataState
        {
            get { return _tempFileState; }
        }

        public static FileSyncTimeStampFixState TimeStampFixState
        {
            get { return _fileSyncTimeStampFixState; }
        }
    }
}
