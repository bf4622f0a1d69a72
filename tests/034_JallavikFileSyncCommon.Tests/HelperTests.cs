/*
 * Tests for the helpers shared by file sync: temp-file bookkeeping, running two actions in
 * parallel, dumping an object's state as text, the summary of a queue profile, merging one
 * object's state into another, and reading a log file back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using Xunit;

namespace Jallavik.FileSync.Common.Tests
{
    public class HelperTests
    {
        [Fact]
        public void TheRealFileKeepsItsNewestTempFileWhenAnOlderOneIsDeleted()
        {
            // Two temp names are made for one real file and only the newer one gets attributes;
            // queuing the older for deletion must leave the real file still mapped to them.
            string realFile = "/site/uploadedimages/b.png";
            string olderTempFile = TempFileHelper.GetTempFileFullName(realFile);
            string newerTempFile = TempFileHelper.GetTempFileFullName(realFile);
            var attributes = new SyncedFileAttributes { FullFileName = realFile };
            TempFileHelper.SetTempFileAttribute(newerTempFile, attributes, realFile);

            TempFileHelper.QueueDeleteTempFile(olderTempFile);

            Assert.Same(attributes, TempFileHelper.GetAttributeCorrespondingToRealFile(realFile));
        }

        [Fact]
        public void TheFirstActionsErrorReachesTheCallerWhileTheSecondStillRuns()
        {
            // The first action throws at once while the second sleeps half a second; the error
            // arrives wrapped in an AggregateException.
            var error = Assert.Throws<AggregateException>(() => TaskParallelizer.ExecuteInParallel(
                () => { throw new ArgumentException("first failed"); },
                () => Thread.Sleep(500),
                followConfigRule: false));

            Assert.IsType<ArgumentException>(error.InnerExceptions[0]);
        }

        public class SiteCounts
        {
            public IDictionary<string, int> Counts { get; set; }
        }

        [Fact]
        public void ADictionaryPropertyIsDumpedByKey()
        {
            var state = new SiteCounts { Counts = new Dictionary<string, int> { { "a", 1 } } };

            // Each dictionary entry is written as key[name]=value followed by a comma, inside the
            // property's brackets.
            Assert.Equal("Counts=[key[a]=1,]", StateExtractor.GetPropertyValues(state));
        }

        [Fact]
        public void AQueueProfileWithoutQueueDataSummarisesAsEmpty()
        {
            // The cast picks the constructor that takes a list, so a null list is passed.
            var profile = new LoadBalancingProfile((List<LoadBalanceQueuedFile>)null);

            Assert.Equal("0 folders, 0 files", profile.GetFilesBeingSent());
        }

        public class Named
        {
            public string[] Names { get; set; }
        }

        [Fact]
        public void MergingArraysAppendsTheSourceItems()
        {
            var target = new Named { Names = new[] { "a" } };

            ObjectMerger.MergeState(new Named { Names = new[] { "b" } }, target, false);

            // The source's items are added after the target's, which gives {"a", "b"}.
            Assert.Equal(new[] { "a", "b" }, target.Names);
        }

        [Fact]
        public void ReadingALogWithoutFiltersGivesEveryLineUnchanged()
        {
            string file = Path.GetTempFileName();
            try
            {
                // Entries are split with pipes and the second line is a stack-trace continuation;
                // with no filters all three lines come back as written.
                var lines = new[] { "2024-05-01 10:00|error|failed", "   at Sync.Run()", "2024-05-01 10:01|info|done" };
                File.WriteAllLines(file, lines);

                Assert.Equal(lines, FileReader.GetFileContents(file));
            }
            finally
            {
                // Removes the temp file even when the assert fails.
                File.Delete(file);
            }
        }
    }
}
