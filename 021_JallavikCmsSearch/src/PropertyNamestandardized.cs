/*
 * Lower-cases a property name unless it is rank in any casing, which is returned as given. For
 * example, "Rank" stays "Rank" and "Title" becomes "title".
 */
namespace Jallavik.Cms.Search
{
    public class PropertyNamestandardized
    {
        public static string GetCorrectPropertyName(string propertyName)
        {
            if (new System.Collections.Generic.List<string>
                {
                    "rank"
                }.Contains(
                    propertyName.ToLowerInvariant()))
                return propertyName;
            return propertyName.ToLowerInvariant();
        }
    }
}
