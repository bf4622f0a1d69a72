using System.Collections.Generic;
using Xunit;

namespace Jallavik.FileSync.Common.Tests
{
    public class MendTests
    {
        [Fact]
        public void AQueueProfileWithoutQueueDataSummarisesAsEmpty()
        {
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

            Assert.Equal(new[] { "a", "b" }, target.Names);
        }
    }
}
