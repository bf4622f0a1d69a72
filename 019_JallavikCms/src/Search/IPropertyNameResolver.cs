/*
 * Maps a property name, with its category and type, to a resolved name string.
 */
namespace Jallavik.Cms.Search
{
    public interface IPropertyNameResolver
    {
        string Resolve(string name, PropertyCategory category, PropertyType type);
    }
}
