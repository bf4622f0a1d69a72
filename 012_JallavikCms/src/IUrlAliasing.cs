/*
 * Declares alias lookups for content by language, for users and for groups, and clearing a cached
 * community item.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    public interface IUrlAliasing
    {
        string GetAliasForContent(long contentId, int languageId);

        string GetUrlAliasForUser(long UserId);
        string GetUrlAliasForGroup(long GroupId);
        void DeleteCommunityItemCache(long itemId, EkEnumeration.CommunityAliasType itemType);
    }
}
