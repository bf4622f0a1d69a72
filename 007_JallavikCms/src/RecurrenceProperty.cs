/*
 * Internal enum assigning fixed integer codes, zero through six, to seven recurrence fields.
 */
namespace Jallavik.Cms
{
    internal enum RecurrenceProperty
    {
        Id = 0,
        RecurrenceType = 1,
        StartDateUtc = 2,
        EndDateUtc = 3,
        Multiple = 4,
        DaysOfWeek = 5,
        Intervals = 6
    }
}
