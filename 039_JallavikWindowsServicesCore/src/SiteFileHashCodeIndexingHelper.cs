/*
 * Starts hash-code indexing of site files on a thread-pool thread through an asynchronous delegate
 * call. On that thread it creates file watchers for the sites, waits two minutes and compacts the
 * persistent hash storage. Unless configuration turns startup indexing off, it then hands each
 * site whose physical folder exists to SiteIndexer.IndexSite. Indexing is skipped entirely when a
 * worker role is available, and exceptions inside the try block are logged rather than rethrown.
 * Dispose tears down the watchers through the same manager.
 */
using Jallavik.FileSync.Common;
using DataConfiguration = Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.WindowsServices.Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Threading;

namespace Jallavik.WindowsServices.Core
{
    internal static class SiteFileHashCodeIndexingHelper
    {
        internal static void Dispose()
        {
            SiteFileWatcherManager.Dispose();
        }

        internal static void IndexSiteFilesAsync(List<DataConfiguration.SiteInformation> siteInfos)
        {
            Action<List<DataConfiguration.SiteInformation>> d = new Action<List<DataConfiguration.SiteInformation>>(IndexSiteFiles);
            // The completion callback calls EndInvoke, which finishes the asynchronous call and
            // rethrows anything that escaped IndexSiteFiles.
            d.BeginInvoke(siteInfos, IndexSiteFilesCallBack, null);
        }

        private static void IndexSiteFilesCallBack(IAsyncResult result)
        {
            // The cast works because the IAsyncResult returned by a delegate's BeginInvoke is an
            // AsyncResult, which exposes the delegate that was invoked.
            AsyncResult asyncObj = (AsyncResult)result;
            if (asyncObj.AsyncDelegate != null)
            {
                Action<List<DataConfiguration.SiteInformation>> d = (Action<List<DataConfiguration.SiteInformation>>)asyncObj.AsyncDelegate;
                d.EndInvoke(result);
            }
        }

        internal static void IndexSiteFiles(List<DataConfiguration.SiteInformation> siteInfos)
        {
            if (ServiceConfiguration.IsWorkerRoleAvailable)
            {
                ConsoleWriter.WriteLine("startup", "Skipping file sync indexing for Azure.");
                return;
            }

            try
            {
                if (siteInfos == null || siteInfos.Count == 0)
                {
                    ConsoleWriter.WriteLine("startup", "Aborting as siteInfos is NULL or EMPTY.");
                    return;
                }

                // Watchers are created even when startup indexing is disabled, because that
                // configuration check only comes after the delay.
                SiteFileWatcherManager.CreateSiteIndexingFileWatchers(siteInfos);

                ConsoleWriter.WriteLine("startup", "Going to sleep for 2 minutes...");
                // The thread blocks for 120000 ms, which is two minutes. A direct call, rather
                // than one made through IndexSiteFilesAsync, blocks its caller for this time plus
                // the whole indexing run.
                Thread.Sleep(120000);
                PersistentFileHashStorage.Compact();

                if (!CommonConfig.EnableSiteFileHashIndexingAtStartup())
                {
                    ConsoleWriter.WriteLine("startup", "Skipping file sync site indexing as configured.");
                    return;
                }

                ConsoleWriter.WriteLine("startup", "Going to Index Site Files for hash code based file sync.");

                for (int i = 0; i < siteInfos.Count; i++)
                {
                    DataConfiguration.SiteInformation sInfo = siteInfos[i];
                    if (!string.IsNullOrEmpty(sInfo.SitePhysicalPath) && Directory.Exists(sInfo.SitePhysicalPath))
                    {
                        // Only index 0 passes true. If the first entry is skipped for a missing
                        // path, no site gets the first-site flag in this run.
                        SiteIndexer.IndexSite(sInfo, (i == 0));
                    }
                    else
                    {
                        ConsoleWriter.WriteLine("startup", "SiteIndexer.IndexSite> SitePhysicalPath is NULL or EMPTY or does NOT exist on disk.");
                    }
                }

            }
            catch (Exception e)
            {
                // An exception from any site ends the loop, so later sites are not indexed in this
                // run.
                ConsoleWriter.WriteLine(e);
            }
        }
    }
}
