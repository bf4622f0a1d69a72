using System.ServiceModel;
using Jallavik.Sync.Communication;
using Xunit;

namespace Jallavik.WindowsServices.Core.Tests
{
    public class PeerRequestTests
    {
        /// <summary>
        /// A question about a peer that the scheduled sync communication service is asked goes to
        /// the peer's site communication service; with no peer listening it stops there.
        /// </summary>
        [Fact]
        public void PeerQuestionStopsAtTheMissingPeer()
        {
            var service = new SyncCommunicationScheduledService();
            Assert.Throws<EndpointNotFoundException>(() => service.AreYouMultisite("http://127.0.0.1:8799/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc", "server=127.0.0.1;database=cms", "127.0.0.1", "/"));
        }
    }
}
