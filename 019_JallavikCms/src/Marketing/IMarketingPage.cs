namespace Jallavik.Cms.Marketing
{
    /// <summary>
    /// The marketing page API.
    /// </summary>
    public interface IMarketingPage : IBaseCMSAPI<PageData, PageProperty>, ICmsObject
    {
    }
}
