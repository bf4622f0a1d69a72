/*
 * A promoted item, identified by a string Id and found at its Url.
 */
namespace Jallavik.Cms.Interfaces.Search.SearchProfiles
{
    public interface IPromotedContent
    {
        string Id { get; set; }

        string Url { get; set; }
    }
}
