/*
 * Lists analytics event type properties as enum values numbered 0 through 5.
 */
namespace Jallavik.Cms.Analytics.BusinessAnalytics
{
    public enum AnalyticsEventTypeProperty
    {
        Id,
        Name,
        SaveEvent,
        AggregateOnSave,
        ProcedureId,
        ProcedureName
    }
}
