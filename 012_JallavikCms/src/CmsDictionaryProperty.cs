/*
 * Numbers dictionary and variable fields from 0 to 4.
 */
namespace Jallavik.Cms
{
    public enum CmsDictionaryProperty : int
    {
        Id,
        Name,
        VariableId,
        VariableName,
        VariableVal
    }
}
