/*
 * Gives criteria types a read-write flag for including metadata in results.
 */
namespace Jallavik.Cms.Content
{
    public interface IContentCriteria
    {
        bool ReturnMetadata { get; set; }
    }
}
