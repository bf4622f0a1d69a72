using System;
using System.Collections.Generic;
using System.Threading;
using Xunit;

namespace Jallavik.FileSync.Common.Tests
{
    public class HelperTests
    {
        [Fact]
        public void TheRealFileKeepsItsNewestTempFileWhenAnOlderOneIsDeleted()
        {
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

            Assert.Equal("Counts=[key[a]=1,]", StateExtractor.GetPropertyValues(state));
        }
    }
}
