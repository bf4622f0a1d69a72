/*
 * Persona fields, numbered from Id at zero to ParentId at three.
 */
namespace Jallavik.Cms.Marketing
{
    public enum PersonaProperty
    {
        Id, Name, Value,  ParentId
    }
}
