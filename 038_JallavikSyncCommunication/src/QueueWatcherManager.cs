/*
 * Keeps one QueueWatcher for each site whose CMS version supports queuing and whose sync queue is
 * enabled, behind a single process-wide instance. The watcher list is static and guarded by one
 * lock, and a null list means the manager is not running. Start fills the list, while Stop and
 * Dispose tear it down and reset it to null so a later Start rebuilds it. Start(site) and
 * Stop(site) restart or halt a single watcher, found by its connection string name, without
 * touching the others.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Configuration;

using Jallavik.FileSync.Common;
using Jallavik.Sync.Communication;
using Jallavik.Sync.Common;
using Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.Sync.Communication
{
    public class QueueWatcherManager : IDisposable
    {

        private static readonly QueueWatcherManager instance = new QueueWatcherManager();
        private static List<QueueWatcher> QueueWatchers;
        private static readonly object _stopStartSyncLock = new object();


        private QueueWatcherManager() { }

        public static QueueWatcherManager Instance
        {
            get { return instance; }
        }

        public int getQueueCount()
        {
            int count;
            lock (_stopStartSyncLock)
            {
                // Reports 0 when the manager has not been started or has been stopped.
                count = QueueWatchers == null ? 0 : QueueWatchers.Count;
            }
            return count;
        }

        public void Start()
        {
            lock (_stopStartSyncLock)
            {
                if (QueueWatchers == null)
                {
                    // Even zero compatible sites leaves a non-null empty list, so the manager then
                    // counts as running and a second Start only logs.
                    List<string> compatibleSites = getCompatibleSites();
                    QueueWatchers = new List<QueueWatcher>();

                    if (compatibleSites != null)
                    {
                        ConsoleWriter.WriteLine("queuing", String.Format("{0} compatible sites found. Starting queue watchers.", compatibleSites.Count));
                        // foreach compatible site, start a watcher
                        for (int i = 0; i < compatibleSites.Count; i++)
                        {
                            // A watcher that fails to start is logged and left out of the list,
                            // and the remaining sites still get theirs.
                            try
                            {
                                // start a queue for that site
                                QueueWatcher queueWatcher = new QueueWatcher(compatibleSites[i]);
                                queueWatcher.Start();
                                QueueWatchers.Add(queueWatcher);
                                ConsoleWriter.WriteLine("queuing", String.Format("Starting queue watcher for site {0}", compatibleSites[i]));
                            }
                            catch (Exception ex)
                            {
                                ConsoleWriter.WriteLine(ex);
                            }
                        }
                    }
                    else
                    {
                        ConsoleWriter.WriteLine("queuing", "No compatible sites could be found, no queue watchers started.");
                    }
                }
                else
                {
                    ConsoleWriter.WriteLine("queuing", "QueueWatcherManager.Start() could not start as it was already running.");
                }
            }
        }
        public void Stop()
        {
            lock (_stopStartSyncLock)
            {
                for (int i = 0; i < QueueWatchers.Count; i++)
                {
                    QueueWatchers[i].Stop();
                    QueueWatchers[i].Dispose();
                }
                // Resetting to null is what lets Start build the watchers again.
                QueueWatchers = null;
            }
        }
        public void Start(string site)
        {
            lock (_stopStartSyncLock)
            {
                // Watchers are matched by the connection string name they were created with.
                QueueWatcher qWatcher = QueueWatchers.Find(x => x.site == site);
                qWatcher.Start();
            }
        }
        public void Stop(string site)
        {
            lock (_stopStartSyncLock)
            {
                QueueWatcher qWatcher = QueueWatchers.Find(x => x.site == site);
                qWatcher.Stop();
            }
        }

        #region IDisposable Members

        /// <summary>
        /// Disposes each watcher's timer and clears the list, without taking the lock.
        /// </summary>
        public void Dispose()
        {
            if (QueueWatchers != null)
            {
                for (int i = 0; i < QueueWatchers.Count; i++)
                {
                    QueueWatchers[i].Dispose();
                }
            }
            QueueWatchers = null;
        }

        #endregion

        /// <summary>
        /// Reads the CMS sites and connection strings from configuration. For each site that passes
        /// the version and queue-enabled checks, it keeps the connection string name at the same
        /// index. For example, when only the second site qualifies, the result holds only the
        /// second connection string's name.
        /// </summary>
        private List<string> getCompatibleSites()
        {
            List<string> compatibleSites = new List<string>();
            List<SiteInformation> sites = new List<SiteInformation>();
            List<ConnectionStringSettings> database_settings = new List<ConnectionStringSettings>();

            IReadCMSConfigInfo reader = new ReadCMSConfigInfo();
            sites = reader.GetCmsSites();
            database_settings = reader.GetCMSConnectionStrings();

            if (sites != null && sites.Count > 0)
            {
                // EWS Version Compatibility

                for (int i = 0; i < sites.Count; i++)
                {
                    CmsVersion version = CmsVersionParser.GetVersion(sites[i]);
                    if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.QUEUING, version) && sites[i].EnableSyncQueue)
                    {
                        compatibleSites.Add(database_settings[i].Name);
                    }
                }
            }
            return compatibleSites;
        }
    }
}
