/*
 * Declares an empty internal class with no members or behaviour.
 */
namespace Jallavik.Cms.Framework.Services.Search
{
    internal class UserSearchServiceClient
    {
    }
}
