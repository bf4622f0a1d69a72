/*
 * Keeps the process-wide load-balancer state in memory and saves it to the binary file
 * SyncState.critical. The static constructor loads the state from that file, fills any missing
 * collections and starts a timer that saves every five minutes. Stop halts the timer and writes a
 * final copy, and Dispose releases the timer. SyncState holds three load-balancer collections (a
 * pending list, a work queue and a waiting list), each guarded by its own static lock object
 * exposed through a matching SyncLock property. A save holds all three of those locks, so no
 * update that takes them can run while the state is being serialized.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Linq;

namespace Jallavik.FileSync.Common
{    
    public static class SyncStorage
    {
        private static bool _initialized = false;
        private static SyncState _state = null;
        private static bool _savingState = false;

        static SyncStorage()
        {
            // Static field initializers run before this body regardless of where they appear in
            // the class, so the timer, the file name and the save lock already exist when
            // Initialize uses them.
            Initialize();
        }

        private static ReliableTimer _saveStateTimer = new ReliableTimer(0);
        private static string _stateFileName = "SyncState.critical";

        /// <summary>
        /// Inializes state storage. This method can be called several times without any ill-effects.
        /// </summary>
        public static void Initialize()
        {
            // After the first successful call, the state is not reloaded and the timer is not
            // restarted.
            if (_initialized)
            {
                return;
            }

            // Initialize service state
            _state = ObjectSerializer.DeSerializeObjectFromBinaryFile<SyncState>(_stateFileName);
            // Replaces any collection that came back null from the file with an empty one, so
            // later code can use all three without null checks.
            _state.Initialize();
            _initialized = true;

            ConsoleWriter.WriteLine("Client|De-Serialized & Initialized service state from file.");

            // Intialize timers
            _saveStateTimer.Interval = (1000 * 5 * 60); // 5 minutes
            _saveStateTimer.CallBack = _saveStateTimer_Elapsed;
            _saveStateTimer.Start(null);

            ConsoleWriter.WriteLine("Client|Started service state save timer.");
        }

        /// <summary>
        /// Stops the timer first so no periodic save starts after the final one. The final copy
        /// goes through WriteState rather than SaveState, so it waits on the lock instead of being
        /// skipped while a timer save is running.
        /// </summary>
        public static void Stop()
        {
            // Stop timers
            if (_saveStateTimer != null)
            {
                _saveStateTimer.Stop();

                ConsoleWriter.WriteLine("Client|Stopped service state save timer.");
            }

            // Persist a final copy of the state
            WriteState();
        }

        /// <summary>
        /// Only releases the timer and writes no state; Stop is what persists the final copy.
        /// </summary>
        public static void Dispose()
        {
            // Dispose timers
            if (_saveStateTimer != null)
            {
                _saveStateTimer.Dispose();
            }
        }

        private static void _saveStateTimer_Elapsed(object state)
        {
            // Lowers this thread's priority for the periodic save so the save competes less with
            // other threads.
            Thread.CurrentThread.Priority = ThreadPriority.BelowNormal;

            SaveState();
        }

        [NonSerialized]
        private static object _saveStateSyncLock = new object();

        public static void SaveState()
        {
            // A call made while another save is running returns at once instead of waiting, so
            // saves never queue up. The lock in WriteState still keeps two writers out of the file.
            if (_savingState)
            {
                return;
            }

            _savingState = true;

            try
            {
                // Let only 1 thread save state at any given time.            
                WriteState();
            }
            finally
            {
                _savingState = false;
            }

        }

        private static void WriteState()
        {
            // Takes the save lock, then the queue-data, waiting-data and work-queue locks, always
            // in this order. Code that holds more than one of these locks must take them in the
            // same order, or it can deadlock with a save.
            lock (_saveStateSyncLock)
            lock (_state.LoadBalancerQueueDataSyncLock)
            lock (_state.LoadBalancerQueuedWaitingDataSyncLock)
            lock (_state.LoadBalancerWorkQueueSyncLock)
            {
                ObjectSerializer.SerializeToBinaryFile(_stateFileName, _state);
            }
        }

        /// <summary>
        /// Provides access to the current state
        /// </summary>
        public static SyncState ServiceState
        {
            get { return _state; }
        }




        /// <summary>
        /// The three lock objects are static, so every SyncState instance, including a freshly
        /// deserialized one, shares the same locks.
        /// </summary>
        [Serializable]
        public class SyncState
        {
           

            [NonSerialized]
            private static object _loadBalancerQueueDataSyncLock = new object();
            private List<LoadBalanceQueuedFile> _loadBalancerQueueData = new List<LoadBalanceQueuedFile>();
            
            [NonSerialized]
            private static object _loadBalancerWorkQueueSyncLock = new object();
            /// <summary>
            /// FIFO queue; GetLoadBalancerWorkQueueCopy returns its items in dequeue order.
            /// </summary>
            private Queue<LoadBalanceQueuedFile> _loadBalancerWorkQueue = new Queue<LoadBalanceQueuedFile>();
            
            [NonSerialized]
            private static object _loadBalancerQueuedWaitingDataSyncLock = new object();
            private List<LoadBalanceQueuedFile> _loadBalancerQueuedWaitingData = new List<LoadBalanceQueuedFile>();



            public SyncState()
            {

            }

            /// <summary>
            /// Needed after loading, because a stored state may lack any of the three collections.
            /// Collections that are already non-null are left as they are.
            /// </summary>
            public void Initialize()
            {
                if (_loadBalancerQueueData == null)
                {
                    _loadBalancerQueueData = new List<LoadBalanceQueuedFile>();
                }

                if (_loadBalancerWorkQueue == null)
                {
                    _loadBalancerWorkQueue = new Queue<LoadBalanceQueuedFile>();
                }
                if (_loadBalancerQueuedWaitingData == null)
                {
                    _loadBalancerQueuedWaitingData = new List<LoadBalanceQueuedFile>();
                }
            }



            /// <summary>
            /// NOTE: You cannot lock on a property -- you can lock on the backer and dup it
            /// </summary>
            /// <param name="row"></param>
            /// <returns></returns>
            public Boolean AddToLoadBalancerQueueData(LoadBalanceQueuedFile row)
            {
                lock (LoadBalancerQueueDataSyncLock)
                {
                    // A row counts as a duplicate when both its FullFileName and its
                    // FileWatcherChangeType equal those of an existing entry. The same file with a
                    // different change type is still added. Returns true only when the row was
                    // added.
                    if (!LoadBalancerQueueData.Exists(p => p.FullFileName == row.FullFileName && p.FileWatcherChangeType == row.FileWatcherChangeType))
                    {
                        LoadBalancerQueueData.Add(row);
                        return true;
                    }
                }

                return false;
            }

            
            public List<LoadBalanceQueuedFile> GetLoadBalancerWorkQueueCopy()
            {
                // The copy is made under the lock, so callers can iterate it while other threads
                // enqueue or dequeue. A missing queue yields an empty list.
                lock (_loadBalancerWorkQueueSyncLock)
                {
                    if (_loadBalancerWorkQueue == null)
                        return new List<LoadBalanceQueuedFile>();
                    
                    return _loadBalancerWorkQueue.ToList();
                }
            }

            public Boolean AnyListContainsItems()
            {
                // Checks each collection under its own lock, one after another, and returns true
                // at the first non-empty one. The answer therefore reflects each collection at the
                // moment it was checked, not all three at a single instant.
                lock(_loadBalancerQueueDataSyncLock)
                    if(_loadBalancerQueueData != null && _loadBalancerQueueData.Count > 0)
                        return true;

                lock(_loadBalancerWorkQueueSyncLock)
                    if(_loadBalancerWorkQueue != null && _loadBalancerWorkQueue.Count > 0)
                        return true;

                lock (_loadBalancerQueuedWaitingDataSyncLock)
                    if(_loadBalancerQueuedWaitingData != null && _loadBalancerQueuedWaitingData.Count >0)
                        return true;

                return false;
            }

            /// <summary>
            /// These properties hand out the live collections. Callers must hold the matching
            /// SyncLock object while reading or changing them, since those are the same locks
            /// WriteState takes during a save.
            /// </summary>
            public List<LoadBalanceQueuedFile> LoadBalancerQueuedWaitingData
            {
                get
                {
                    return _loadBalancerQueuedWaitingData;
                }
            }

            public Object LoadBalancerQueuedWaitingDataSyncLock
            {
                get { return _loadBalancerQueuedWaitingDataSyncLock; }

            }

            public Queue<LoadBalanceQueuedFile> LoadBalancerWorkQueue
            {
                get
                {
                    return _loadBalancerWorkQueue;
                }
            }

            public Object LoadBalancerWorkQueueSyncLock
            {
                get { return _loadBalancerWorkQueueSyncLock; }
            }

            public List<LoadBalanceQueuedFile> LoadBalancerQueueData
            {
                get
                {
                    return _loadBalancerQueueData;
                }                
            }

            public Object LoadBalancerQueueDataSyncLock
            {
                get { return _loadBalancerQueueDataSyncLock; }

            }
 
        }

    }
}
