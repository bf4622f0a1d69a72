/*
 * Tests the helpers the blob sync relies on, each test in its own temporary folder. A replica id
 * file is created on first read and reused after that. A name change counts as a move only when it
 * is more than a doubled slash. The sync managers accept progress handlers. The shared Amazon
 * bucket is named after the access key and lays out paths as stack, site, folder and file.
 */
using System;
using System.IO;
using Jallavik.Cloud.Amazon.Storage;
using Jallavik.Cloud.Common;
using Jallavik.Cloud.Sync;
using Xunit;

namespace Jallavik.Cloud.Tests
{
    /// <summary>The rules the blob sync rests on: replica ids, moves, and where the shared bucket keeps a site's files.</summary>
    public class SyncTests : IDisposable
    {
        /// <summary>
        /// xunit creates a new instance for each test, so every test gets its own folder under a
        /// fresh GUID.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "p003-" + Guid.NewGuid().ToString("N"));

        public SyncTests()
        {
            Directory.CreateDirectory(_folder);
        }

        public void Dispose()
        {
            // The recursive delete also removes whatever files a test wrote.
            Directory.Delete(_folder, true);
        }

        [Fact]
        public void AReplicaIdIsWrittenOnceAndThenReadBack()
        {
            string idFile = Path.Combine(_folder, "blobsync.id");
            // The file does not exist yet, so this call creates it with a new non-empty GUID.
            Guid first = SyncHelper.GetReplicaId(idFile);
            Assert.NotEqual(Guid.Empty, first);
            // The second call reads the stored GUID back instead of making another.
            Assert.Equal(first, SyncHelper.GetReplicaId(idFile));

            File.WriteAllText(idFile, "not a guid\n");
            // A file holding something other than a GUID throws FormatException; it is not
            // overwritten.
            Assert.Throws<FormatException>(() => SyncHelper.GetReplicaId(idFile));
        }

        /// <summary>
        /// Rows: a doubled slash alone is not a move; a changed file name or a changed folder is.
        /// </summary>
        [Theory]
        [InlineData("site/images//logo.png", "site/images/logo.png", false)]
        [InlineData("site/images/logo.png", "site/images/logo2.png", true)]
        [InlineData("site/images/logo.png", "site/img/logo.png", true)]
        public void ABlobWhoseNameChangedIsMovedRatherThanOverwritten(string oldName, string newName, bool moved)
        {
            Assert.Equal(moved, SyncHelper.IsMoveOrRename(oldName, newName));
        }

        [Fact]
        public void ANewSyncManagerTakesAndDropsProgressHandlers()
        {
            // An empty handler is enough; the test only needs adding and removing it to succeed on
            // both managers.
            EventHandler<BlobProgressEventArgs> handler = (sender, e) => { };
            var amazon = new Jallavik.Cloud.Amazon.BlobSync.S3SyncManager("AKIAEXAMPLE", "secret");
            amazon.ProgressChanged += handler;
            amazon.ProgressChanged -= handler;
            // The Azure manager is given a well-formed base64 key, so construction does not fail
            // on the key format.
            var azure = new Jallavik.Cloud.Azure.Sync.AzureBlobSyncManager("jallaviksite", Convert.ToBase64String(new byte[64]));
            azure.ProgressChanged += handler;
            azure.ProgressChanged -= handler;
        }

        [Fact]
        public void TheCommonBucketIsTheAccountsAndHoldsEachSiteUnderItsStack()
        {
            var bucket = new CommonBucketManager(new AWSAPITokens { AccessKey = "AKIAEXAMPLE", SecretKey = "secret" });
            // The name is a fixed prefix followed by the access key in lower case: "AKIAEXAMPLE"
            // gives "ekcbakiaexample".
            Assert.Equal("ekcbakiaexample", bucket.GenerateBucketName());
            // true puts the bucket name first, and empty segments are skipped: stack1, site1, "",
            // install.xml gives ".../stack1/site1/install.xml".
            Assert.Equal("ekcbakiaexample/stack1/site1/install.xml", bucket.GetCommonBucketPath(true, "stack1", "site1", "", "install.xml"));
            // false leaves the bucket out; the empty site and file name drop away, leaving
            // "stack1/completedinstances".
            Assert.Equal("stack1/completedinstances", bucket.GetCommonBucketPath(false, "stack1", "", "completedinstances", ""));
            // A token with no secret key is refused in the constructor.
            Assert.Throws<InvalidAPITokenException>(() => new CommonBucketManager(new AWSAPITokens { AccessKey = "AKIAEXAMPLE" }));
        }
    }
}
