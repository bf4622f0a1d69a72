namespace Jallavik.Cms.Analytics.BusinessAnalytics
{
    /// <summary>
    /// The analytics event type API.
    /// </summary>
    public interface IAnalyticsEventType : ICmsObject
    {
    }
}
