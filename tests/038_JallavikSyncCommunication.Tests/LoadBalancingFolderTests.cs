/*
 * Calls two internal static helpers of the sync communication assembly through reflection. One
 * decides whether a file system watcher's folder overlaps a folder that a load-balancing profile
 * syncs; the other cleans the shared scope filter up after a sync. WatcherMatches creates a real
 * folder and watcher under a per-instance temporary site, since FileSystemWatcher needs an
 * existing path, and Dispose deletes that site if it was made.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Reflection;
using Jallavik.FileSync.Common;
using Xunit;

namespace Jallavik.Sync.Communication.Tests
{
    /// <summary>The folders a load-balanced sync pauses its file watchers for, and the scope filter it hands back after a sync.</summary>
    public class LoadBalancingFolderTests : IDisposable
    {
        private readonly string _site = Path.Combine(Path.GetTempPath(), "p038-lb-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            if (Directory.Exists(_site))
            {
                Directory.Delete(_site, true);
            }
        }

        private static object CallInternal(string typeName, string method, params object[] args)
        {
            // The type is looked up by name in the assembly that holds LoadBalanceSync, and only
            // non-public static methods are searched. Any exception the helper throws comes back
            // wrapped in a TargetInvocationException.
            return typeof(LoadBalanceSync).Assembly.GetType("Jallavik.Sync.Communication." + typeName)
                .GetMethod(method, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);
        }

        private bool WatcherMatches(string watchedFolder, string syncingFolder)
        {
            // Only the watched folder is created; the syncing folder is given as a path alone.
            Directory.CreateDirectory(Path.Combine(_site, watchedFolder));
            // The receiving server is named after this machine's host name, and the sending server
            // is a different name.
            var profile = new LoadBalancingProfile { SyncReceivingServerName = Dns.GetHostName(), SyncSendingServerName = "peer" };
            profile.SyncingFolders.Add(new SyncingFolderPath(SyncedPathSource.UiWorkstation, Path.Combine(_site, syncingFolder)));
            using (var watcher = new FileSystemWatcher(Path.Combine(_site, watchedFolder)))
            {
                return (bool)CallInternal("FileWatcherFolderMatcher", "Matches", watcher, profile);
            }
        }

        [Fact]
        public void A_watcher_matches_a_syncing_folder_it_lies_in_or_holds_but_not_a_sibling_with_a_longer_name()
        {
            // Watched assets/12 lies inside the syncing assets folder, assets matches assets with
            // a trailing separator, and assets holds assets/12. img does not match img2, even
            // though "img" is a prefix of "img2".
            Assert.True(WatcherMatches(Path.Combine("assets", "12"), "assets"));
            Assert.True(WatcherMatches("assets", "assets" + Path.DirectorySeparatorChar));
            Assert.True(WatcherMatches("assets", Path.Combine("assets", "12")));
            Assert.False(WatcherMatches("img", "img2"));
        }

        [Fact]
        public void Cleaning_up_after_a_sync_leaves_the_file_names_another_sync_added_to_the_shared_filter()
        {
            var profile = new SyncProfileActions();
            profile.ScopeFilter = new EkFileSyncScopeFilter();
            // Both syncs added report.pdf, lower-cased.
            profile.ScopeFilter.FileNameIncludes.AddRange(new[] { "report.pdf", "report.pdf" });
            var inclusion = new DetectChangesHelper.ChangeResponse { ChangeType = DetectChangesHelper.ResponseType.IncludedFiles, IncludedFiles = new List<string> { "Report.pdf" } };
            var exclusion = new DetectChangesHelper.ChangeResponse { ChangeType = DetectChangesHelper.ResponseType.ExcludedFolders, IncludedFiles = new List<string> { "Report.pdf" }, ExcludedFolders = new List<string> { "archive" } };
            profile.ScopeFilter.SubdirectoryExcludes.Add("archive");

            // Between them the two calls remove a single report.pdf, matched to Report.pdf despite
            // the case, and remove archive. The other sync's report.pdf entry stays because only
            // one occurrence is taken out.
            CallInternal("FileSyncChangeDetectionHelper", "CleanupAfterSynchronize", profile, inclusion);
            CallInternal("FileSyncChangeDetectionHelper", "CleanupAfterSynchronize", profile, exclusion);

            Assert.Equal(new[] { "report.pdf" }, profile.ScopeFilter.FileNameIncludes);
            Assert.Empty(profile.ScopeFilter.SubdirectoryExcludes);
        }
    }
}
