/*
 * Three filter targets, none, files or directories, numbered 0 to 2.
 */
namespace Jallavik.Cms.Sync.Client
{
    public enum FilterTarget
    {
        None = 0,
        Files = 1,
        Directories = 2
    }
}
