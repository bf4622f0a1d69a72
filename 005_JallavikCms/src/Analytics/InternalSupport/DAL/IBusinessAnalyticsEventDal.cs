/*
 * Declares the contract for writing one analytics event record through a data-access layer.
 */
namespace Jallavik.Cms.Analytics.InternalSupport.DAL
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

    public interface IBusinessAnalyticsEventDal
    {
        void Log(IAnalyticsEventData eventObject);
    }
}
