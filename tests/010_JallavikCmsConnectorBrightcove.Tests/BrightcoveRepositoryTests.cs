/*
 * Drives the Brightcove video, playlist and ingest repositories against a local loopback server
 * and checks each HTTP request they send and how they read the reply. The three test repositories
 * share one static server. Each test first sets the server's Respond function, then calls a
 * repository, then compares the recorded method, path, query, content type and body with the
 * expected request. Because the server is static, every test class instance clears the recorded
 * requests first, so a test sees only its own calls.
 */
using System;
using System.IO;
using System.Linq;
using Jallavik.Cms.Connector.Brightcove;
using Jallavik.Tests;
using Xunit;

namespace Jallavik.Cms.Connector.Brightcove.Tests
{
    /// <summary>
    /// The repositories take their service address from the virtual BaseUrl and fetch a token only
    /// once AccessTokenExpiredAt has passed: these subclasses point BaseUrl at the loopback server
    /// and set a token that has not expired, and leave everything else to the repositories.
    /// </summary>
    internal static class Service
    {
        /// <summary>
        /// One server for all tests; its Url is the root that each BaseUrl below builds on.
        /// </summary>
        public static readonly LoopbackServer Server = new LoopbackServer();

        /// <summary>
        /// The account path every request should carry: the "6001" passed to each repository
        /// constructor, put into the "{0}" of BaseUrl.
        /// </summary>
        public const string Account = "/v1/accounts/6001/";
    }

    internal class TestVideoRepository : VideoRepository
    {
        /// <summary>
        /// With AccessTokenExpiredAt at DateTime.MaxValue the token never counts as expired, so
        /// only the calls under test reach the server.
        /// </summary>
        public TestVideoRepository() : base("client", "secret", "6001") { AccessTokenExpiredAt = DateTime.MaxValue; }

        /// <summary>
        /// Keeps the "{0}" placeholder so the repository still puts in the account id itself, as it
        /// would with the real address.
        /// </summary>
        public override string BaseUrl { get { return Service.Server.Url + "v1/accounts/{0}/"; } }
    }

    internal class TestPlaylistRepository : PlaylistRepository
    {
        /// <summary>
        /// Same arrangement as TestVideoRepository, for playlists.
        /// </summary>
        public TestPlaylistRepository() : base("client", "secret", "6001") { AccessTokenExpiredAt = DateTime.MaxValue; }

        public override string BaseUrl { get { return Service.Server.Url + "v1/accounts/{0}/"; } }
    }

    internal class TestIngestRepository : IngestRepository
    {
        /// <summary>
        /// Same arrangement again, for upload locations and ingest jobs.
        /// </summary>
        public TestIngestRepository() : base("client", "secret", "6001") { AccessTokenExpiredAt = DateTime.MaxValue; }

        public override string BaseUrl { get { return Service.Server.Url + "v1/accounts/{0}/"; } }
    }

    public class BrightcoveRepositoryTests
    {
        /// <summary>
        /// Shorthand for the shared server, so the tests read without the Service prefix.
        /// </summary>
        private static LoopbackServer Server { get { return Service.Server; } }

        public BrightcoveRepositoryTests()
        {
            // xUnit builds a new instance for each test, so this clears whatever earlier tests
            // recorded; the same lock guards every read of Requests.
            lock (Server.Requests) Server.Requests.Clear();
        }

        private static void Answer(string countJson, string listJson)
        {
            // Paths containing "/counts/" get the count JSON and every other path gets the list
            // JSON, so the repository can ask for both in either order. A null argument is passed
            // when a test expects no request of that kind.
            Server.Respond = r => Tuple.Create(200, r.PathAndQuery.Contains("/counts/") ? countJson : listJson);
        }

        private static string[] Sent()
        {
            // Turns each recorded request into "METHOD path?query", in the order sent, so the
            // expected lists can be compared as plain strings.
            lock (Server.Requests) return Server.Requests.Select(r => r.Method + " " + r.PathAndQuery).ToArray();
        }

        [Fact]
        public void Videos_GetAll_AsksForOnePageNewestFirstAndTheTotal()
        {
            Answer("{\"count\":42}", "[{\"id\":\"7\",\"name\":\"Intro\"},{\"id\":\"8\",\"name\":\"Outro\"}]");

            int total;
            // Page 3 with 20 per page: the offset is (3 - 1) * 20 = 40, as the second expected
            // request shows.
            var videos = new TestVideoRepository().GetAll(3, 20, out total);

            Assert.Equal(42, total);
            Assert.Equal(new[] { "Intro", "Outro" }, videos.Select(v => v.name));
            // The count is requested before the page, and it carries no sort, limit or offset.
            Assert.Equal(new[]
            {
                "GET " + Service.Account + "counts/videos",
                "GET " + Service.Account + "videos?sort=-updated_at&limit=20&offset=40"
            }, Sent());
        }

        [Fact]
        public void Videos_Search_FiltersTheListAndTheCountAlike()
        {
            Answer("{\"count\":1}", "[{\"id\":\"7\",\"name\":\"Cats\"}]");

            int total;
            // Search type "4" becomes a tags: filter and "DESC" becomes a leading minus on the
            // sort field. Page 2 of 10 gives offset 10.
            var videos = new TestVideoRepository().Search("cats", "4", "name", "DESC", 2, 10, out total);

            Assert.Equal(1, total);
            Assert.Equal("7", videos.Single().id);
            // The count request carries the same q and sort as the list, so the total matches the
            // filtered list.
            Assert.Equal(new[]
            {
                "GET " + Service.Account + "counts/videos?q=tags:cats&sort=-name",
                "GET " + Service.Account + "videos?q=tags:cats&sort=-name&limit=10&offset=10"
            }, Sent());
        }

        [Fact]
        public void Videos_Search_DropsAnUnknownSearchTypeAndSortsAscendingUnlessDesc()
        {
            Answer("{\"count\":5}", "[]");

            int total;
            // Search type "9" gives no q at all. "asc" gives an unsigned sort. Page 0 with size 0
            // adds no limit or offset to either request.
            new TestVideoRepository().Search("cats", "9", "name", "asc", 0, 0, out total);

            Assert.Equal(new[]
            {
                "GET " + Service.Account + "counts/videos?sort=name",
                "GET " + Service.Account + "videos?sort=name"
            }, Sent());
        }

        [Fact]
        public void Videos_Search_SendsATermWithSpacesAndAmpersandsAsOneValue()
        {
            Answer("{\"count\":1}", "[]");

            int total;
            // Search type "1" becomes a name: filter.
            new TestVideoRepository().Search("cats & dogs", "1", "name", "asc", 0, 0, out total);

            // Spaces go out as %20 and the ampersand as %26, so "cats & dogs" stays one q value
            // and does not split the query string.
            Assert.Equal(new[]
            {
                "GET " + Service.Account + "counts/videos?q=name:cats%20%26%20dogs&sort=name",
                "GET " + Service.Account + "videos?q=name:cats%20%26%20dogs&sort=name"
            }, Sent());
        }

        [Fact]
        public void Videos_Read_GetsOneVideo()
        {
            // Read makes no count request, so no count JSON is given.
            Answer(null, "{\"id\":\"5\",\"name\":\"Launch\",\"duration\":1200,\"tags\":[\"news\"]}");

            var video = new TestVideoRepository().Read(5);

            Assert.Equal("Launch", video.name);
            Assert.Equal(1200, video.duration);
            Assert.Equal("GET " + Service.Account + "videos/5", Sent().Single());
        }

        [Fact]
        public void AFailedStatus_GivesNullAndAZeroTotal()
        {
            // The body is valid JSON with both an id and a count, so the results below show that
            // failure is decided by the status codes (500 for counts, 404 otherwise) and not by
            // the content.
            Server.Respond = r => Tuple.Create(r.PathAndQuery.Contains("/counts/") ? 500 : 404, "{\"id\":\"5\",\"count\":3}");

            int total;
            var repository = new TestVideoRepository();

            Assert.Null(repository.Read(5));
            // A failed count and list give a null list, not an empty one, and leave total at 0.
            Assert.Null(repository.GetAll(1, 10, out total));
            Assert.Equal(0, total);
            Assert.False(repository.Delete(5));
        }

        [Fact]
        public void Videos_Create_PostsTheModelAsJson()
        {
            // 201 Created counts as success for Create.
            Server.Respond = r => Tuple.Create(201, "{\"id\":\"99\",\"name\":\"New\"}");

            var created = new TestVideoRepository().Create(
                new VideoCreateModel { name = "New", reference_id = "ref-1", tags = new[] { "a", "b" } });

            Assert.Equal("99", created.id);
            var sent = Server.Last;
            Assert.Equal("POST " + Service.Account + "videos", sent.Method + " " + sent.PathAndQuery);
            Assert.StartsWith("application/json", sent.ContentType);
            // Properties left unset go out as JSON null.
            Assert.Equal("{\"name\":\"New\",\"description\":null,\"reference_id\":\"ref-1\",\"tags\":[\"a\",\"b\"]}", sent.Body);
        }

        [Fact]
        public void Videos_Update_PatchesTheVideo()
        {
            Server.Respond = r => Tuple.Create(200, "{\"id\":\"99\",\"name\":\"Renamed\"}");

            // Update takes the video id as a separate string argument and puts it in the path.
            var updated = new TestVideoRepository().Update(new VideoCreateModel { name = "Renamed" }, "99");

            Assert.Equal("Renamed", updated.name);
            var sent = Server.Last;
            Assert.Equal("PATCH " + Service.Account + "videos/99", sent.Method + " " + sent.PathAndQuery);
            Assert.StartsWith("application/json", sent.ContentType);
            // Only the name is checked here, so other properties left unset may also appear in the
            // body.
            Assert.Contains("\"name\":\"Renamed\"", sent.Body);
        }

        [Fact]
        public void Videos_Delete_DeletesTheVideo()
        {
            // 204 with an empty body counts as success for Delete.
            Server.Respond = r => Tuple.Create(204, "");

            Assert.True(new TestVideoRepository().Delete(5));
            Assert.Equal("DELETE " + Service.Account + "videos/5", Sent().Single());
        }

        [Fact]
        public void Videos_Upload_StopsWithNullWhenTheVideoCannotBeCreated()
        {
            Server.Respond = r => Tuple.Create(400, "{}");

            // Upload starts by creating the video with a POST. The 400 answer makes that step
            // fail.
            var result = new TestVideoRepository().Upload(new VideoCreateModel { name = "Clip" }, "clip.mp4", new MemoryStream(new byte[] { 1, 2, 3 }));

            Assert.Null(result);
            // Neither an upload location nor an ingest is asked for.
            Assert.Equal("POST " + Service.Account + "videos", Sent().Single());
        }

        /// <summary>
        /// This GetAll takes no paging arguments. Its request has a fixed limit of 15 and offset 0,
        /// sorted newest-updated first.
        /// </summary>
        [Fact]
        public void Playlists_GetAll_AsksForTheFirstFifteenAndTheTotal()
        {
            Answer("{\"count\":31}", "[{\"id\":\"3\",\"name\":\"Featured\",\"video_ids\":[\"7\",\"8\"]}]");

            int total;
            var playlists = new TestPlaylistRepository().GetAll(out total);

            Assert.Equal(31, total);
            Assert.Equal(new[] { "7", "8" }, playlists.Single().video_ids);
            Assert.Equal(new[]
            {
                "GET " + Service.Account + "counts/playlists",
                "GET " + Service.Account + "playlists?sort=-updated_at&limit=15&offset=0"
            }, Sent());
        }

        [Fact]
        public void Playlists_Read_GetsOnePlaylist()
        {
            Answer(null, "{\"id\":\"3\",\"name\":\"Featured\",\"type\":\"EXPLICIT\"}");

            var playlist = new TestPlaylistRepository().Read(3);

            Assert.Equal("EXPLICIT", playlist.type);
            Assert.Equal("GET " + Service.Account + "playlists/3", Sent().Single());
        }

        [Fact]
        public void Playlists_ListAndCountTheirVideos()
        {
            Answer("{\"count\":2}", "[{\"id\":\"7\"},{\"id\":\"8\"}]");

            var repository = new TestPlaylistRepository();

            // GetVideos and CountVideos each make one request, in the order called. Only the count
            // path contains "/counts/", so each gets its own answer.
            Assert.Equal(2, repository.GetVideos(3).Count);
            Assert.Equal(2, repository.CountVideos(3).count);
            Assert.Equal(new[]
            {
                "GET " + Service.Account + "playlists/3/videos",
                "GET " + Service.Account + "counts/playlists/3/videos"
            }, Sent());
        }

        [Fact]
        public void Ingest_GetS3Bucket_AsksForTheUploadLocationOfTheFile()
        {
            Answer(null, "{\"bucket\":\"b1\",\"object_key\":\"k1\",\"access_key_id\":\"AK\",\"api_request_url\":\"https://files/k1\"}");

            // The file name goes into the path unencoded after "upload-urls/".
            var bucket = new TestIngestRepository().GetS3Bucket("99", "clip.mp4");

            Assert.Equal("b1", bucket.bucket);
            Assert.Equal("https://files/k1", bucket.api_request_url);
            Assert.Equal("GET " + Service.Account + "videos/99/upload-urls/clip.mp4", Sent().Single());
        }

        [Fact]
        public void Ingest_DynamicIngest_PostsTheMasterAndProfile()
        {
            Server.Respond = r => Tuple.Create(200, "{\"id\":\"job-1\"}");

            var job = new TestIngestRepository().DynamicIngest(
                new VideoUploadModel { master = new MasterModel { url = "https://files/k1" }, profile = "high-resolution", capture_images = true }, "99");

            Assert.Equal("job-1", job.id);
            var sent = Server.Last;
            Assert.Equal("POST " + Service.Account + "videos/99/ingest-requests", sent.Method + " " + sent.PathAndQuery);
            // use_archived_master is written even though it is never set, so it goes out as false.
            // The capture_images property is written under the hyphenated key "capture-images".
            Assert.Equal("{\"master\":{\"url\":\"https://files/k1\",\"use_archived_master\":false},\"profile\":\"high-resolution\",\"capture-images\":true}", sent.Body);
        }
    }
}
