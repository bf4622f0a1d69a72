/*
 * Marketing program fields, numbered from Id at zero to Code at six.
 */
namespace Jallavik.Cms.Marketing
{
    public enum ProgramProperty
    {
        Id, 
        Name, 
        Description, 
        FolderType, 
        StartDate, 
        EndDate, 
        Code
    }
}
