/*
 * Lets callers read the ID of the page being built, without setting it.
 */
namespace Jallavik.Cms.Interfaces.PageBuilder
{
    public interface IPageBuilder
    {
        long PageId { get; }
    }
}
