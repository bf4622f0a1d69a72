/*
 * Wraps the base repository's GET calls for playlists, their videos and their counts in blocking
 * methods; each builds a relative path, runs the async request on the thread pool and waits on its
 * result. GetAll makes two requests: one for the total count and one for the first page.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Jallavik.Cms.Connector.Brightcove
{
    /**
    * Handle all Brightcove API operations against the Playlists endpoint.
    *
    * REFERENCE: https://docs.brightcove.com/en/video-cloud/playlist-api/index.html
    */
    public class PlaylistRepository : CmsRepository
    {

        public PlaylistRepository(string clientId, string clientSecret, string accountId) : base(clientId, clientSecret, accountId)
        {
        }

        public List<PlaylistModel> GetAll(out int total)
        {
            int limit = 15;
            var filters = new List<string>();
            filters.Add("sort=-updated_at");
            filters.Add(String.Format("limit={0}", limit));
            filters.Add(String.Format("offset={0}", 0));
            // The filter list always has three entries, so the path is always
            // "playlists?sort=-updated_at&limit=15&offset=0": the 15 most recently updated
            // playlists.
            string path = String.Format("playlists{0}", filters.Count() > 0 ? String.Format("?{0}", String.Join("&", filters.ToArray())) : String.Empty);
            var countPlaylists = Count();
            // The total comes from a separate count request, so it can exceed the page size; a
            // null count gives 0.
            total = countPlaylists?.count ?? 0;
            var task = Task.Run(async () =>
            {
                return await GET<List<PlaylistModel>>(path);
            });

            // Result blocks until the request finishes and wraps any failure in an
            // AggregateException.
            return task.Result;
        }

        public PlaylistModel Read(long id)
        {
            string path = String.Format("playlists/{0}", id);
            var task = Task.Run(async () =>
            {
                return await GET<PlaylistModel>(path);
            });

            return task.Result;
        }

        public CountModel Count()
        {
            var task = Task.Run(async () =>
            {
                return await GET<CountModel>("counts/playlists");
            });

            return task.Result;
        }

        public List<VideoModel> GetVideos(long playlist_id)
        {
            string path = String.Format("playlists/{0}/videos", playlist_id);
            var task = Task.Run(async () =>
            {
                return await GET<List<VideoModel>>(path);
            });

            return task.Result;
        }

        public CountModel CountVideos(long playlist_id)
        {
            // For id 42 this gives "counts/playlists/42/videos".
            string path = String.Format("counts/playlists/{0}/videos", playlist_id);
            var task = Task.Run(async () =>
            {
                return await GET<CountModel>(path);
            });

            return task.Result;
        }
    }
}
