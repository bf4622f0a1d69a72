/*
 * One liked page from a Graph likes response, with its id, name, category and creation time.
 */
using System;

namespace Jallavik.Facebook.Graph.User
{
    public class FacebookUserLikeInfo
    {
        public long id { get; set; }
        public string name { get; set; }
        public string category { get; set; }
        public DateTime created_time { get; set; }
    }
}
