using System.Net;
using System.Net.Sockets;
using Jallavik.Sync.SyncServices;
using Xunit;

namespace Jallavik.Sync.SyncServices.Tests
{
    public class LicenceCheckTests
    {
        /// <summary>
        /// The site's eSync licence is 043's licence check of the key its settings hold: the check
        /// asks the site's database for the key (a listener stands where SQL Server would), gets
        /// none, and refuses.
        /// </summary>
        [Fact]
        public void IsSyncable_asks_the_sites_database_for_its_key_and_the_licence_check_refuses()
        {
            var database = new TcpListener(IPAddress.Loopback, 0);
            database.Start();
            try
            {
                var asked = database.AcceptTcpClientAsync();
                string connectionString = "Data Source=127.0.0.1," + ((IPEndPoint)database.LocalEndpoint).Port + ";Initial Catalog=cms;Connect Timeout=2";

                Assert.False(new SiteCommunicationService().IsSyncable(connectionString, "/"));
                Assert.True(asked.Wait(5000));
            }
            finally
            {
                database.Stop();
            }
        }
    }
}
