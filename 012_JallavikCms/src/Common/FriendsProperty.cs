using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// FriendsProperty is an object that the Friends Taxonomy Entity
    /// field names are referenced. 
    /// class).
    /// </summary>
    public enum FriendsProperty
    {
        /// <summary>
        /// FriendUserId
        /// </summary>
        FriendUserId,

        /// <summary>
        /// TaxonomyId
        /// </summary>
        TaxonomyId,

        /// <summary>
        /// UserId
        /// </summary>
        UserId,

        /// <summary>
        /// TaxonomyName
        /// </summary>
        TaxonomyName,

        /// <summary>
        /// TaxonomyPath
        /// </summary>
        TaxonomyPath,

        // The names part 009 (community) gives these properties.
        FriendId = FriendUserId,
        Avatar = TaxonomyPath + 1,
        DisplayName,
        Email,
        LastName,
        Username,
        FirstName
    }
}
