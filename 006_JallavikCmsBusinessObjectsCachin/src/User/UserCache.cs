namespace Jallavik.Cms.BusinessObjects.Caching.User
{
    /// <summary>
    /// The cache key of a user: the segment that the user's cached entries (friends, group
    /// memberships) depend on, so that removing it drops them.
    /// </summary>
    public class UserCache
    {
        /// <summary>
        /// The segment key of the user: user 42 gives "Segment:Jallavik:User:ObjectId:42".
        /// </summary>
        public static string GetStaticCacheKey(long userId)
        {
            return "Segment:Jallavik:User:ObjectId:" + userId;
        }
    }
}
