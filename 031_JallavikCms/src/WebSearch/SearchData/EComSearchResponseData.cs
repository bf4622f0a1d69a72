namespace Jallavik.Cms.WebSearch.SearchData
{
    /// <summary>
    /// A response of the product (commerce) search; the product search control keeps a list of them.
    /// </summary>
    public class EComSearchResponseData : SearchResponseData
    {
    }
}
