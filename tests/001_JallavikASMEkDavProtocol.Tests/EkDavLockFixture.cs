/*
 * Checks WebDAV write locks end to end. A LOCK returns a token, other writers get 423, and a
 * request that names the token in an If header gets through. The tests also cover UNLOCK, a lock
 * on a folder that covers its members, a lock on an unmapped name, and refreshing a lock. The
 * token from one request's Lock-Token header is fed into later If and Lock-Token headers, so the
 * steps inside each test must run in order.
 */
using System.Xml;
using Xunit;

namespace Jallavik.ASM.EkDavProtocol.Tests
{
    public class EkDavLockFixture
    {
        /// <summary>
        /// A lockinfo body asking for an exclusive write lock with owner "ann"; the test reads the
        /// owner back from the lock discovery XML.
        /// </summary>
        private const string ExclusiveLock =
            "<D:lockinfo xmlns:D='DAV:'><D:lockscope><D:exclusive/></D:lockscope><D:locktype><D:write/></D:locktype><D:owner>ann</D:owner></D:lockinfo>";

        private readonly MemoryDav dav = new MemoryDav();

        public EkDavLockFixture()
        {
            dav.Folder("/docs/");
            dav.File("/docs/a.txt", "first");
        }

        [Fact]
        public void ALockKeepsOthersOutUntilItIsUnlocked()
        {
            // The Timeout header asks for a 600-second lock. The item already exists, so the
            // answer is 200 rather than 201.
            DavAnswer locked = dav.Send("LOCK", "/docs/a.txt", ExclusiveLock, "Timeout", "Second-600");
            Assert.Equal(200, locked.StatusCode);
            string token = locked.Headers["Lock-Token"];
            Assert.StartsWith("<opaquelocktoken:", token);
            XmlDocument xml = locked.Xml;
            XmlNamespaceManager ns = locked.Ns(xml);
            // The Lock-Token header wraps the token in angle brackets, while the locktoken href in
            // the body holds it bare, so the brackets are trimmed before comparing.
            Assert.Equal(token.Trim('<', '>'), xml.SelectSingleNode("/d:prop/d:lockdiscovery/d:activelock/d:locktoken/d:href", ns).InnerText);
            Assert.Equal("ann", xml.SelectSingleNode("//d:owner", ns).InnerText);

            // Neither request names the token, so both the write and a second exclusive lock are
            // refused with 423, and the content is unchanged.
            Assert.Equal(423, dav.Send("PUT", "/docs/a.txt", "theirs").StatusCode);
            Assert.Equal(423, dav.Send("LOCK", "/docs/a.txt", ExclusiveLock).StatusCode);
            Assert.Equal("first", dav.Text("/docs/a.txt"));

            // An untagged If list "(<token>)" proves the client holds the lock, so the write
            // succeeds with 204.
            Assert.Equal(204, dav.Send("PUT", "/docs/a.txt", "mine", "If", "(" + token + ")").StatusCode);
            Assert.Equal("mine", dav.Text("/docs/a.txt"));

            Assert.Equal(204, dav.Send("UNLOCK", "/docs/a.txt", null, "Lock-Token", token).StatusCode);
            Assert.Equal(204, dav.Send("PUT", "/docs/a.txt", "theirs").StatusCode);
            // Once the lock is gone a PUT without a token succeeds, and unlocking with the old
            // token answers 409.
            Assert.Equal(409, dav.Send("UNLOCK", "/docs/a.txt", null, "Lock-Token", token).StatusCode);
        }

        [Fact]
        public void ADeepLockOnAFolderCoversWhatItHolds()
        {
            // A LOCK with no Depth header on a folder is expected to cover a.txt as well.
            string token = dav.Send("LOCK", "/docs/", ExclusiveLock).Headers["Lock-Token"];

            Assert.Equal(423, dav.Send("PUT", "/docs/a.txt", "theirs").StatusCode);
            Assert.Equal(423, dav.Send("DELETE", "/docs/a.txt").StatusCode);
            // A tagged If list names the locked folder's URL with its token, and that lets the
            // write to a member through.
            Assert.Equal(204, dav.Send("PUT", "/docs/a.txt", "mine", "If", "<http://dav.test/site/docs/> (" + token + ")").StatusCode);
        }

        [Fact]
        public void ALockOnAnUnmappedNameMakesALockNullItemThatPutFills()
        {
            // /docs/new.txt does not exist, so the lock creates a lock-null placeholder
            // (MemFolder.CreateLockNull) and answers 201.
            DavAnswer locked = dav.Send("LOCK", "/docs/new.txt", ExclusiveLock);
            Assert.Equal(201, locked.StatusCode);
            string token = locked.Headers["Lock-Token"];

            // The placeholder has no content, so GET answers 404, and a PUT without the token is
            // refused with 423.
            Assert.Equal(404, dav.Send("GET", "/docs/new.txt").StatusCode);
            Assert.Equal(423, dav.Send("PUT", "/docs/new.txt", "theirs").StatusCode);
            // A PUT that carries the token turns the placeholder into a real resource
            // (MemLockNull.ConvertToResource), which answers 201.
            Assert.Equal(201, dav.Send("PUT", "/docs/new.txt", "mine", "If", "(" + token + ")").StatusCode);
            Assert.Equal("mine", dav.Text("/docs/new.txt"));
        }

        [Fact]
        public void ALockWithoutBodyRefreshesTheLockTheIfHeaderNames()
        {
            string token = dav.Send("LOCK", "/docs/a.txt", ExclusiveLock, "Timeout", "Second-60").Headers["Lock-Token"];

            // A LOCK without a body refreshes the lock named in the If header, and the new Timeout
            // value is reported in the answer.
            DavAnswer refreshed = dav.Send("LOCK", "/docs/a.txt", null, "If", "(" + token + ")", "Timeout", "Second-3600");
            Assert.Equal(200, refreshed.StatusCode);
            Assert.Equal("Second-3600", refreshed.Xml.SelectSingleNode("//*[local-name()='timeout']").InnerText);

            // An If header naming a token that no lock holds fails the precondition with 412.
            Assert.Equal(412, dav.Send("LOCK", "/docs/a.txt", null, "If", "(<opaquelocktoken:none>)").StatusCode);
        }
    }
}
