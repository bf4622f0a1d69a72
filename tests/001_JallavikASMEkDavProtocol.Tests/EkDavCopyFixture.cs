/*
 * Checks COPY and MOVE by sending requests through MemoryDav and then reading the in-memory tree
 * back to see what moved, what was copied and what stayed. Each test starts from the tree built in
 * the constructor and asserts both the status code and the items left at the source and the
 * destination. The Destination header is given either as a full URL with host or as a path
 * starting with the "/site" application path, and both forms are expected to name the same item.
 */
using Xunit;

namespace Jallavik.ASM.EkDavProtocol.Tests
{
    public class EkDavCopyFixture
    {
        private readonly MemoryDav dav = new MemoryDav();

        /// <summary>
        /// xUnit creates a new instance for each test, so every test gets a fresh MemoryDav holding
        /// this tree: /docs/, /docs/a.txt, /docs/b.txt and /docs/sub/.
        /// </summary>
        public EkDavCopyFixture()
        {
            dav.Folder("/docs/");
            dav.File("/docs/a.txt", "first");
            dav.File("/docs/b.txt", "second");
            dav.Folder("/docs/sub/");
        }

        [Fact]
        public void CopyMakesASecondItem()
        {
            // The destination carries the test host and the "/site" prefix; the core is expected
            // to resolve it to /docs/sub/c.txt, which does not exist yet, so the answer is 201.
            DavAnswer answer = dav.Send("COPY", "/docs/a.txt", null, "Destination", "http://dav.test/site/docs/sub/c.txt");

            Assert.Equal(201, answer.StatusCode);
            Assert.Equal("first", dav.Text("/docs/a.txt"));
            Assert.Equal("first", dav.Text("/docs/sub/c.txt"));
        }

        [Fact]
        public void CopyOntoAnItemNeedsOverwrite()
        {
            // With Overwrite F an existing destination must not be replaced: 412 comes back and
            // b.txt keeps "second".
            DavAnswer refused = dav.Send("COPY", "/docs/a.txt", null, "Destination", "/site/docs/b.txt", "Overwrite", "F");
            Assert.Equal(412, refused.StatusCode);
            Assert.Equal("second", dav.Text("/docs/b.txt"));

            // With Overwrite T the destination is replaced, and replacing an existing item answers
            // 204, not 201.
            DavAnswer replaced = dav.Send("COPY", "/docs/a.txt", null, "Destination", "/site/docs/b.txt", "Overwrite", "T");
            Assert.Equal(204, replaced.StatusCode);
            Assert.Equal("first", dav.Text("/docs/b.txt"));
        }

        [Fact]
        public void CopyOfAFolderAtDepth0LeavesItsMembers()
        {
            // Depth 0 copies only the folder itself. The second COPY has no Depth header, and the
            // test expects a deep copy that brings a.txt along.
            Assert.Equal(201, dav.Send("COPY", "/docs/", null, "Destination", "/site/copy/", "Depth", "0").StatusCode);
            Assert.NotNull(dav["/copy/"]);
            Assert.Null(dav["/copy/a.txt"]);

            Assert.Equal(201, dav.Send("COPY", "/docs/", null, "Destination", "/site/deep/").StatusCode);
            Assert.Equal("first", dav.Text("/deep/a.txt"));
        }

        [Fact]
        public void CopyWithoutDestinationOrOntoItselfIsRefused()
        {
            // Four refusals in turn: no Destination gives 400, a destination equal to the source
            // gives 403, another host gives 502, and a parent that does not exist (/nothing/)
            // gives 409.
            Assert.Equal(400, dav.Send("COPY", "/docs/a.txt").StatusCode);
            Assert.Equal(403, dav.Send("COPY", "/docs/a.txt", null, "Destination", "/site/docs/a.txt").StatusCode);
            Assert.Equal(502, dav.Send("COPY", "/docs/a.txt", null, "Destination", "http://elsewhere.test/site/docs/z.txt").StatusCode);
            Assert.Equal(409, dav.Send("COPY", "/docs/a.txt", null, "Destination", "/site/nothing/z.txt").StatusCode);
        }

        [Fact]
        public void MoveTakesTheItemToItsDestination()
        {
            DavAnswer answer = dav.Send("MOVE", "/docs/a.txt", null, "Destination", "http://dav.test/site/docs/sub/a.txt");

            Assert.Equal(201, answer.StatusCode);
            Assert.Null(dav["/docs/a.txt"]);
            Assert.Equal("first", dav.Text("/docs/sub/a.txt"));
        }

        [Fact]
        public void MoveOntoAnItemNeedsOverwrite()
        {
            Assert.Equal(412, dav.Send("MOVE", "/docs/a.txt", null, "Destination", "/site/docs/b.txt", "Overwrite", "F").StatusCode);
            Assert.Equal("first", dav.Text("/docs/a.txt"));

            // With no Overwrite header the move replaces b.txt and answers 204, the same as
            // Overwrite T.
            Assert.Equal(204, dav.Send("MOVE", "/docs/a.txt", null, "Destination", "/site/docs/b.txt").StatusCode);
            Assert.Null(dav["/docs/a.txt"]);
            Assert.Equal("first", dav.Text("/docs/b.txt"));
        }
    }
}
