/*
 * Selects which name a user directory search uses; the values are fixed at 0, 1 and 2.
 */
namespace Jallavik.Cms.Framework.UI
{
    public enum DirectorySearchType
    {
        FirstName = 0,
        LastName = 1,
        DisplayName = 2,
    }
}
