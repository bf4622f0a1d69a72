/*
 * Sends requests through the shared SiteDomain, an ASP.NET application hosted in an application
 * domain of its own, and checks what its modules and handlers answer. The checks cover Basic
 * authentication on WebDAV document links, gzip and deflate compression, byte ranges of static
 * files, and image resizing per breakpoint. xunit builds the fixture once for the "Site"
 * collection, so every test here shares one site folder, and files written with SiteFile stay
 * there for later tests. FormsAuthenticationTests instead hosts a second application with only the
 * forms module and deletes its folder after its asserts.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using Jallavik.Cms.Tests.Site;
using Xunit;

namespace Jallavik.ASM.BrameRia.Tests
{
    /// <summary>Requests of the site, served by the modules and handlers 029's Web.config names (see Site.cs).</summary>
    [Collection("Site")]
    public class SiteTests
    {
        /// <summary>
        /// The collection fixture xunit passes to the constructor; the same instance serves every
        /// test of the "Site" collection.
        /// </summary>
        private readonly SiteDomain site;

        public SiteTests(SiteDomain site)
        {
            this.site = site;
        }

        /// <summary>
        /// Writes content at a path relative to the site's folder, creating missing directories and
        /// overwriting an existing file. The static file handler then serves it at the same path as
        /// a URL. Returns the full path.
        /// </summary>
        private string SiteFile(string path, byte[] content)
        {
            string file = Path.Combine(site.Folder, path);
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllBytes(file, content);
            return file;
        }

        /// <summary>
        /// Builds one header in the "Name: value" form Request takes: "user:password" is encoded as
        /// UTF-8, then Base64.
        /// </summary>
        private static string Basic(string credentials)
        {
            return "Authorization: Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(credentials));
        }

        [Fact]
        public void ADocumentLinkWithoutCredentialsIsChallengedForBasicOnes()
        {
            // A path under the WebDAV root with no Authorization header must get 401 and a
            // challenge naming the realm.
            SiteResponse response = site.Site.Request("GET", "/ekdavroot_5_7_1033/Docs/report.docx");
            Assert.Equal(401, response.Status);
            Assert.Equal("Basic Realm=\"CMS 400 Server\"", response.Header("WWW-Authenticate"));

            // A password that is not the user's is refused the same way; the site's other pages ask for none.
            Assert.Equal(401, site.Site.Request("GET", "/ekdavroot_5_7_1033/Docs/report.docx", Basic("editor:wrong")).Status);
            // DevicePreviews lies outside the WebDAV root, so its answer carries no challenge.
            Assert.Null(site.Site.Request("GET", "/api/ux/site/DevicePreviews").Header("WWW-Authenticate"));
        }

        [Fact]
        public void BasicCredentialsAreReadAndCheckedAgainstTheUsersPassword()
        {
            // A plain name, a name with a domain prefix, and the name with the _ekdav suffix using
            // the login token 7 as password must all pass.
            foreach (string credentials in new[] { "editor:s3cret", "INTRANET\\editor:s3cret", "editor_ekdav:7" })
            {
                SiteResponse response = site.Site.Request("GET", "/ekdavroot_5_7_1033/Docs/report.docx", Basic(credentials));
                // Any status but 401 passes. No test writes report.docx, so this only checks that
                // authentication lets the request through.
                Assert.NotEqual(401, response.Status);
                Assert.Null(response.Header("WWW-Authenticate"));
            }
            // The login token stands for the password only with the publishing suffix.
            Assert.Equal(401, site.Site.Request("GET", "/ekdavroot_5_7_1033/Docs/report.docx", Basic("editor:7")).Status);
        }

        [Fact]
        public void TheSitesOwnAnswersAreCompressedForClientsThatTakeGzip()
        {
            // With no Accept-Encoding the JSON comes back uncompressed; its text is the reference
            // for the compressed answers.
            SiteResponse plain = site.Site.Request("GET", "/api/ux/site/DevicePreviews");
            Assert.Equal(200, plain.Status);
            Assert.Null(plain.Header("Content-Encoding"));
            Assert.StartsWith("[{\"BrandName\"", plain.Text);

            // With both gzip and deflate offered, gzip is chosen. The body is decompressed and
            // must equal the plain text exactly.
            SiteResponse gzipped = site.Site.Request("GET", "/api/ux/site/DevicePreviews", "Accept-Encoding: gzip, deflate");
            Assert.Equal("gzip", gzipped.Header("Content-Encoding"));
            using (var gzip = new GZipStream(new MemoryStream(gzipped.Body), CompressionMode.Decompress))
            using (var reader = new StreamReader(gzip))
            {
                Assert.Equal(plain.Text, reader.ReadToEnd());
            }

            // With only deflate offered, deflate is used.
            Assert.Equal("deflate", site.Site.Request("GET", "/api/ux/site/DevicePreviews", "Accept-Encoding: deflate").Header("Content-Encoding"));
        }

        [Fact]
        public void TheStaticFileHandlerAnswersAByteRange()
        {
            // Ten ASCII digits, so each byte offset equals the digit stored there.
            SiteFile("uploadedfiles/Docs/notes.txt", Encoding.ASCII.GetBytes("0123456789"));

            // Ranges are inclusive: bytes=2-5 selects offsets 2, 3, 4 and 5, giving "2345" out of
            // 10 bytes, with status 206.
            SiteResponse range = site.Site.Request("GET", "/uploadedfiles/Docs/notes.txt", "Range: bytes=2-5");
            Assert.Equal(206, range.Status);
            Assert.Equal("bytes 2-5/10", range.Header("Content-Range"));
            Assert.Equal("2345", range.Text);

            // The last three bytes; a range past the end from the start is the whole file; no range, all of it.
            SiteResponse last = site.Site.Request("GET", "/uploadedfiles/Docs/notes.txt", "Range: bytes=-3");
            // The suffix range -3 on a 10-byte file starts at 10 - 3 = 7 and ends at 9.
            Assert.Equal("bytes 7-9/10", last.Header("Content-Range"));
            Assert.Equal("789", last.Text);
            // 0-99 covers the whole file, so the answer is 200 with all ten bytes rather than 206.
            SiteResponse all = site.Site.Request("GET", "/uploadedfiles/Docs/notes.txt", "Range: bytes=0-99");
            Assert.Equal(200, all.Status);
            Assert.Equal("0123456789", all.Text);
            SiteResponse whole = site.Site.Request("GET", "/uploadedfiles/Docs/notes.txt");
            Assert.Equal("bytes", whole.Header("Accept-Ranges"));
            Assert.Equal("0123456789", whole.Text);
            // A missing file gives 404.
            Assert.Equal(404, site.Site.Request("GET", "/uploadedfiles/Docs/missing.txt").Status);
        }

        [Fact]
        public void TwoByteRangeRequestsServedAtOnceEachGetTheirOwnBytes()
        {
            // One MiB of the repeating alphabet, so offset i holds 'a' + i % 26; offsets 2-5 are
            // therefore "cdef".
            byte[] content = new byte[1024 * 1024];
            for (int i = 0; i < content.Length; i++)
            {
                content[i] = (byte)('a' + i % 26);
            }
            SiteFile("uploadedfiles/Docs/long.txt", content);

            // While one request sends two long ranges, another asks for four bytes, again and again.
            var twoRanges = System.Threading.Tasks.Task.Run(() => Enumerable.Range(0, 10)
                .Select(i => site.Site.Request("GET", "/uploadedfiles/Docs/long.txt", "Range: bytes=0-1,2-1048575")).ToList());
            // The main thread sends 50 single-range requests while the task sends 10 two-range
            // requests over nearly the whole file. Each answer is checked against its own expected
            // bytes, so answers served at the same time must not mix.
            for (int i = 0; i < 50; i++)
            {
                SiteResponse four = site.Site.Request("GET", "/uploadedfiles/Docs/long.txt", "Range: bytes=2-5");
                Assert.Equal("bytes 2-5/1048576", four.Header("Content-Range"));
                Assert.Equal("cdef", four.Text);
            }
            // Result waits for the task. Every two-range answer is multipart and must end with the
            // closing boundary line.
            foreach (SiteResponse both in twoRanges.Result)
            {
                Assert.Equal(206, both.Status);
                Assert.EndsWith("--<q1w2e3r4t5y6u7i8o9p0>--\r\n", both.Text);
            }
        }

        [Fact]
        public void AnAnswerOfTwoByteRangesIsAsLongAsItsContentLengthSays()
        {
            SiteFile("uploadedfiles/Docs/two.txt", Encoding.ASCII.GetBytes("0123456789"));

            // Two ranges give a multipart body whose Content-Length must equal the number of bytes
            // actually received.
            SiteResponse both = site.Site.Request("GET", "/uploadedfiles/Docs/two.txt", "Range: bytes=0-1,4-5");
            Assert.Equal(206, both.Status);
            Assert.Equal(both.Body.Length.ToString(), both.Header("Content-Length"));
            // Each part has the boundary, the file's content type, its own Content-Range, a blank
            // line, then the bytes followed by CRLF.
            Assert.StartsWith("--<q1w2e3r4t5y6u7i8o9p0>\r\nContent-Type: text/plain\r\nContent-Range: bytes 0-1/10\r\n\r\n01\r\n", both.Text);
        }

        [Fact]
        public void AnImageOfTheLibraryIsResizedToTheBreakpointTheRequestNames()
        {
            // A 200×100 PNG is written to a folder the adaptive image settings cover and to one
            // they do not.
            byte[] png;
            using (var image = new Bitmap(200, 100))
            using (var stream = new MemoryStream())
            {
                image.Save(stream, ImageFormat.Png);
                png = stream.ToArray();
            }
            SiteFile("uploadedimages/gallery/photo.png", png);
            SiteFile("uploadedfiles/photo.png", png);

            // TargetTypeID=phone names the breakpoint. The expected 40×20 keeps the source's 2:1
            // ratio, and the format stays PNG.
            SiteResponse resized = site.Site.Request("GET", "/uploadedimages/gallery/photo.png?TargetTypeID=phone");
            Assert.Equal(200, resized.Status);
            using (var image = Image.FromStream(new MemoryStream(resized.Body)))
            {
                Assert.Equal(new Size(40, 20), image.Size);
                Assert.Equal(ImageFormat.Png, image.RawFormat);
            }

            // Outside the folders the settings name, the image is served as it is.
            Assert.Equal(png, site.Site.Request("GET", "/uploadedfiles/photo.png?TargetTypeID=phone").Body);
        }
    }

    /// <summary>A folder of one file served through the forms authentication module, which 029's Web.config does not name.</summary>
    public class FormsAuthenticationTests
    {
        /// <summary>
        /// Same encoding as Basic, under the Forms scheme this module reads.
        /// </summary>
        private static string Forms(string credentials)
        {
            return "Authorization: Forms " + Convert.ToBase64String(Encoding.UTF8.GetBytes(credentials));
        }

        [Fact]
        public void FormsCredentialsAreCheckedAgainstTheModulesUser()
        {
            // A fresh folder whose Web.config turns ASP.NET's own authentication off and names
            // only the forms module, plus one text file to serve.
            string folder = Path.Combine(Path.GetTempPath(), "002-forms-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "Web.config"), "<configuration><system.web><authentication mode=\"None\" /><httpModules>"
                + "<add name=\"Forms\" type=\"Jallavik.ASM.BrameRia.Security.FormsAuthenticationModule, Jallavik.ASM.BrameRia\" />"
                + "</httpModules></system.web></configuration>");
            File.WriteAllText(Path.Combine(folder, "notes.txt"), "notes");
            // bin is a symbolic link made with ln to this test's output, so ASP.NET can load Site
            // and the module from it. WaitForExit makes sure the link exists before the host is
            // created.
            using (var link = System.Diagnostics.Process.Start("ln", "-s \"" + AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "\" \"" + Path.Combine(folder, "bin") + "\""))
            {
                link.WaitForExit();
            }
            // Start is not called here; the requests only use the module and static file serving.
            var site = (Site)System.Web.Hosting.ApplicationHost.CreateApplicationHost(typeof(Site), "/", folder);

            // User1:pwd gets the file's text. A wrong password, or no header at all, gets 401.
            Assert.Equal("notes", site.Request("GET", "/notes.txt", Forms("User1:pwd")).Text);
            Assert.Equal(401, site.Request("GET", "/notes.txt", Forms("User1:other")).Status);
            Assert.Equal(401, site.Request("GET", "/notes.txt").Status);
            // The folder is removed only when every assert above has passed.
            Directory.Delete(folder, true);
        }
    }
}
