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
    }
}
