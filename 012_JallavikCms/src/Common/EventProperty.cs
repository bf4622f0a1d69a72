namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Sort and filter fields for events. Start and end are UTC.
    /// </summary>
    public enum EventProperty
    {
        Id,
        CalendarId,
        LanguageId,
        Title,
        Status,
        Location,
        Description,
        StartUtc,
        EndUtc,
        Duration,
        IsAllDay,
        IsCancelled,
        IsVariance,
        RecurrenceId,
        ParentEventId,
        RecurrenceType,
        RecurrenceEndDate,
        DateCreated,
        DateModified,
        LastEditorLastName,
        LastEditorFirstName
    }
}
