/*
 * Checks folder creation, deletion and method handling through MemoryDav: MKCOL under an existing
 * parent, under a missing parent and on an existing item, a DELETE that removes a whole subtree,
 * and the OPTIONS answer and refusal of a method the server does not know.
 */
using Jallavik.ASM.EkDavProtocol.Server;
using Xunit;

namespace Jallavik.ASM.EkDavProtocol.Tests
{
    public class EkDavMkColFixture
    {
        private readonly MemoryDav dav = new MemoryDav();

        public EkDavMkColFixture()
        {
            dav.Folder("/docs/");
        }

        [Fact]
        public void MkcolMakesAFolderInItsParent()
        {
            Assert.Equal(201, dav.Send("MKCOL", "/docs/new/").StatusCode);
            // The new item must be a folder type, which MemFolder.CreateFolder guarantees by
            // adding a MemFolder.
            Assert.IsAssignableFrom<IEkDavFolder>(dav["/docs/new/"]);
        }

        [Fact]
        public void MkcolWhereTheParentIsMissingIsAConflict()
        {
            // Without a parent folder nothing is created: the answer is 409 and the path stays
            // empty.
            Assert.Equal(409, dav.Send("MKCOL", "/nothing/new/").StatusCode);
            Assert.Null(dav["/nothing/new/"]);
        }

        [Fact]
        public void MkcolOnAnExistingItemIsNotAllowed()
        {
            // /docs/ already exists, so MKCOL on it answers 405.
            Assert.Equal(405, dav.Send("MKCOL", "/docs/").StatusCode);
        }
    }

    public class EkDavDeleteFixture
    {
        [Fact]
        public void DeleteRemovesAFolderWithWhatItHolds()
        {
            MemoryDav dav = new MemoryDav();
            dav.Folder("/docs/");
            dav.File("/docs/a.txt", "hello");

            DavAnswer answer = dav.Send("DELETE", "/docs/");

            Assert.Equal(204, answer.StatusCode);
            Assert.Null(dav["/docs/"]);
            Assert.Null(dav["/docs/a.txt"]);
            // The second DELETE finds nothing at the path and answers 404.
            Assert.Equal(404, dav.Send("DELETE", "/docs/").StatusCode);
        }
    }

    public class EkDavMethodFixture
    {
        [Fact]
        public void OptionsAnnouncesLockingAndTheMethods()
        {
            DavAnswer answer = new MemoryDav().Send("OPTIONS", "/");

            Assert.Equal(200, answer.StatusCode);
            // "1, 2" declares WebDAV compliance classes 1 and 2; class 2 is the one that includes
            // LOCK and UNLOCK.
            Assert.Equal("1, 2", answer.Headers["DAV"]);
            Assert.Contains("PROPFIND", answer.Headers["Allow"]);
        }

        [Fact]
        public void AMethodTheServerDoesNotKnowIsNotAllowed()
        {
            // BREW is not a WebDAV method, so the answer is 405 with its standard reason phrase.
            DavAnswer answer = new MemoryDav().Send("BREW", "/");

            Assert.Equal(405, answer.StatusCode);
            Assert.Equal("Method Not Allowed", answer.StatusDescription);
        }
    }
}
