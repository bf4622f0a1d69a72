/*
 * Wrapper for the top-level data array of a likes response.
 */
using Microsoft.VisualBasic;

namespace Jallavik.Facebook.Graph.User
{
    internal class FacebookUserLikeList
    {
        public FacebookUserLikeInfo[] data { get; set; }
    }
}
