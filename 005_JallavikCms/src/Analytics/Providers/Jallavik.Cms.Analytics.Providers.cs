using Jallavik.Cms;
using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;
using System.Collections.Generic;
namespace Jallavik.Cms.Analytics.Providers
{
    /// <summary>
    /// Interface for a provider that can log a business analytics event.
    /// </summary>
    public interface IBusinessAnalyticsEventProvider : ICmsObject
    {
        
        /// <summary>
        /// Logs the specified analytics event.
        /// </summary>
        /// <param name="eventObject">The analytics event to log.</param>
        void Log(IAnalyticsEventData eventObject);
    }
    
    /// <summary>
    /// Interface for a provider that can query business analytics data.
    /// </summary>
    public interface IBusinessAnalyticsQueryProvider : ICmsObject
    {
        
        /// <summary>
        /// Gets a list of report names.
        /// </summary>
        /// <returns>A list of report names.</returns>
        IList<string> GetReportNameList();
        
        /// <summary>
        /// Gets a list of analytics event items.
        /// </summary>
        /// <param name="queryRequest">An <see cref="T:Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IAnalyticsQueryRequest"/> that represents the request for information about the analytics events.</param>
        /// <returns>The list of <see cref="T:Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IAnalyticsEventItem"/>.</returns>
        IList<IAnalyticsEventItem> GetList(IAnalyticsQueryRequest queryRequest);
        
        /// <summary>
        /// Returns a list of all the events for a particular content item.
        /// </summary>
        /// <param name="queryRequest">The query information contained in the request.</param>
        /// <returns>A list of <see cref="T:Jallavik.Cms.Framework.Analytics.BusinessAnalytics.IContentEventItem"/> objects containing the information about all events for a particular content item.</returns>
        IList<IContentEventItem> GetList(IContentQueryRequest queryRequest);
    }
}
namespace Jallavik.Cms.Analytics.Providers.Google
{
    
    
    /// <summary>
    /// Callback delegate.
    /// </summary>
    public delegate void CallbackDelegate<T>(T item);
}
namespace Jallavik.Cms.Analytics.Providers
{
    
    
    /// <summary>
    /// Interface for the Google Analytics settings.
    /// </summary>
    public interface IGoogleAnalyticsProviderv3
    {
        
        /// <summary>
        /// Gets the user account for the Google Analytics API.
        /// </summary>
        /// <returns>The user account for the Google Analytics API.</returns>
        string GetUserAccount();
        
        /// <summary>
        /// Gets the profile id for the Google Analytics API.
        /// </summary>
        /// <returns>The profile Id for the Google Analytics API.</returns>
        int GetProfileId();
        
        /// <summary>
        /// Gets the key file path for the Google Analytics API.
        /// </summary>
        /// <returns>The key file path for the Google Analytics API.</returns>
        string GetKeyFilePath();
        
        /// <summary>
        /// Gets the account email address for the Google Analytics API.
        /// </summary>
        /// <returns>The account email address for the Google Analytics API.</returns>
        string GetEmailAddress();
    }
}
