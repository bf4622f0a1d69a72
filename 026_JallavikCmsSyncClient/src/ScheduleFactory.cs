/*
 * Turns a schedule interval into a new schedule object. Never and OnDemand give a base Schedule
 * with Recurrence set here, while the other four intervals give their own subclasses.
 */
namespace Jallavik.Cms.Sync.Client
{
    using ICommon = Jallavik.FileSync.Common;

    /// <summary>
    /// Creates a schedule appropriate to the interval type.
    /// </summary>
    public static class ScheduleFactory
    {
        /// <summary>
        /// Creates a schedule appropriate to the interval type.
        /// </summary>
        /// <param name="interval">The interval type.</param>
        /// <returns>The appropriate schedule.</returns>
        public static Schedule Create(ICommon.ScheduleInterval interval)
        {
            Schedule result = null;
            switch (interval)
            {
                case ICommon.ScheduleInterval.Never:
                    // Never and OnDemand share one type, so only Recurrence tells them apart;
                    // Relationship.Delete checks it against Never before saving.
                    result = new Schedule();
                    result.Recurrence = ICommon.ScheduleInterval.Never;
                    break;
                case ICommon.ScheduleInterval.OnDemand:
                    result = new Schedule();
                    result.Recurrence = ICommon.ScheduleInterval.OnDemand;
                    break;
                // Recurrence is not assigned for the subclass cases.
                case ICommon.ScheduleInterval.Hourly:
                    result = new HourlySchedule();
                    break;
                case ICommon.ScheduleInterval.Daily:
                    result = new DailySchedule();
                    break;
                case ICommon.ScheduleInterval.Weekly:
                    result = new WeeklySchedule();
                    break;
                case ICommon.ScheduleInterval.Monthly:
                    result = new MonthlySchedule();
                    break;

                // Any unlisted value, such as an integer cast to the enum, throws, so a returned
                // schedule is never null.
                default:
                    throw new System.ArgumentException("Unrecognized interval.");
            }

            return result;
        }
    }
}
