/*
 * Internal named search profile that groups user profiles, promotions and keyword profiles;
 * keyword profiles sit in a HashSet, so equal entries are not stored twice.
 */
namespace Jallavik.Cms.Interfaces.Search.SearchProfiles
{
    using System.Collections.Generic;

    internal interface ISearchProfile
    {
        string Id { get; set; }

        string Name { get; set; }

        ICollection<IUserProfile> UserProfiles { get; set; }

        ICollection<IPromotion> Promotions { get; set; }

        HashSet<IKeywordProfile> KeywordProfiles { get; set; }
    }
}
