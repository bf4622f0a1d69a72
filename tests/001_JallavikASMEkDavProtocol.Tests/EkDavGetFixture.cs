/*
 * Covers reading and writing resource content: GET and HEAD on a stored file, GET on a missing
 * name and on a folder, and PUT creating and then replacing a file. Each class builds its own
 * MemoryDav, and the tests check the status, the body and the content headers the core fills in
 * from MemResource.
 */
using Xunit;

namespace Jallavik.ASM.EkDavProtocol.Tests
{
    public class EkDavGetFixture
    {
        private readonly MemoryDav dav = new MemoryDav();

        public EkDavGetFixture()
        {
            dav.Folder("/docs/");
            dav.File("/docs/a.txt", "hello");
        }

        [Fact]
        public void GetSendsTheContentWithItsTypeLengthAndDate()
        {
            DavAnswer answer = dav.Send("GET", "/docs/a.txt");

            Assert.Equal(200, answer.StatusCode);
            Assert.Equal("hello", answer.Body);
            Assert.Equal("text/plain", answer.ContentType);
            // 5 is the number of UTF-8 bytes in "hello", which is how MemoryDav.File stores the
            // text.
            Assert.Equal(5, answer.ContentLength);
            // Last-Modified comes from the fixed modification time each MemResource is built with,
            // written in the HTTP date format.
            Assert.Equal("Thu, 05 Mar 2020 14:07:09 GMT", answer.Headers["Last-Modified"]);
        }

        [Fact]
        public void AMissingResourceIsNotFoundAndAFolderHasNoContent()
        {
            Assert.Equal(404, dav.Send("GET", "/docs/b.txt").StatusCode);
            // /docs/b.txt is not in the tree, so the answer is 404. /docs/ is a folder and has no
            // content to send, so the answer is 405.
            Assert.Equal(405, dav.Send("GET", "/docs/").StatusCode);
        }
    }

    public class EkDavPutFixture
    {
        private readonly MemoryDav dav = new MemoryDav();

        public EkDavPutFixture()
        {
            dav.Folder("/docs/");
        }

        [Fact]
        public void PutThenGetGivesWhatWasPut()
        {
            DavAnswer put = dav.Send("PUT", "/docs/new.txt", "fresh");
            // The first PUT creates a new item and answers 201, matching the CreatedResponse that
            // MemFolder.CreateResource returns.
            Assert.Equal(201, put.StatusCode);

            DavAnswer get = dav.Send("GET", "/docs/new.txt");
            Assert.Equal(200, get.StatusCode);
            Assert.Equal("fresh", get.Body);

            // A PUT on a name that already exists replaces its content and answers 204, matching
            // MemResource.SaveFromStream.
            Assert.Equal(204, dav.Send("PUT", "/docs/new.txt", "again").StatusCode);
            Assert.Equal("again", dav.Send("GET", "/docs/new.txt").Body);
        }

        [Fact]
        public void PutIntoAMissingFolderIsAConflict()
        {
            // /nothing/ was never added, so no folder can take the new resource and the answer is
            // 409.
            Assert.Equal(409, dav.Send("PUT", "/nothing/new.txt", "fresh").StatusCode);
        }
    }

    public class EkDavHeadFixture
    {
        [Fact]
        public void HeadSendsTheHeadersOfGetWithoutContent()
        {
            MemoryDav dav = new MemoryDav();
            dav.File("/a.txt", "hello");

            DavAnswer answer = dav.Send("HEAD", "/a.txt");

            Assert.Equal(200, answer.StatusCode);
            Assert.Equal(5, answer.ContentLength);
            Assert.Equal("text/plain", answer.ContentType);
            // HEAD reports the same length and type as GET, but the body stays empty.
            Assert.Equal("", answer.Body);
        }
    }
}
