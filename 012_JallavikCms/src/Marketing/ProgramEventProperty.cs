/*
 * Program event fields, valued zero to three in the listed order.
 */
namespace Jallavik.Cms.Marketing
{
    public enum ProgramEventProperty
    {
        Id, 
        ProgramID, 
        ProgramEventTypeId, 
        ContentType
    }
}
