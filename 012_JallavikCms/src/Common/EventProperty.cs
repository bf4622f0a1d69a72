/*
 * Names the calendar event fields, such as timing, recurrence and editor data, that criteria sort
 * or filter by, followed by aliases and further event columns.
 */
namespace Jallavik.Cms.Common
{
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
        LastEditorFirstName,

        // The calendar's names: the same fields under another name share their value.
        EventId = Id,
        FolderId = CalendarId,
        EditorLastName = LastEditorLastName,
        EditorFirstName = LastEditorFirstName,
        /// <summary>
        /// StartTimeUtc and EventStartTime both equal StartUtc, 7; EndDate equals
        /// RecurrenceEndDate, 16, not the event's end time.
        /// </summary>
        StartTimeUtc = StartUtc,
        EndTimeUtc = EndUtc,
        EventStartTime = StartUtc,
        EventEndTime = EndUtc,
        EndDate = RecurrenceEndDate,
        ReccurrenceType = RecurrenceType,
        /// <summary>
        /// Without the explicit value, Multiple would follow ReccurrenceType, 15, and clash with
        /// RecurrenceEndDate, 16; it starts at 21 instead, so the members after it run to Image at
        /// 32.
        /// </summary>
        Multiple = LastEditorFirstName + 1,
        OriginatingTimeZone,
        EditorComment,
        EndDate1,
        StartTimeLocal,
        EventData,
        IsPublished,
        UserId,
        XMLConfigurationId,
        Teaser,
        TemplateConfigurationId,
        Image
    }
}
