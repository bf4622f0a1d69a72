namespace Jallavik.Sync.SyncServices
{
    using System;

    using Jallavik.FileSync.Common.Scheduler.Timers;

    /// <summary>
    /// This is a custom class with the key to the dictionary.
    /// Consider a very high scale scenario where there are a large number of jobs running and a site has
    /// multiple schedules. In that case it makes sense for us to id, schedules on that site by the schedule 
    /// id. 
    /// </summary>
    public class TimerKey
    {
        /// <summary>
        /// Holds the connection string for that site.
        /// </summary>
        private string connectionString;

        /// <summary>
        /// Holds the schedule Id for that schedule on that site.
        /// </summary>
        private long scheduleId;

        /// <summary>
        /// The custom schedule timer.
        /// </summary>
        private ScheduleTimer scheduleTimer;

        /// <summary>
        /// Initializes a new instance of the <see cref="TimerKey" /> class.
        /// </summary>
        public TimerKey()
        {
            // Starts the connection string at empty rather than null, so reading ConnectionString
            // on a default key returns a string.
            this.connectionString = string.Empty;
            this.scheduleId = 0L;
            // No timer is attached yet. Callers must set ScheduleTimer before relying on it,
            // because the getter returns null until then.
            ScheduleTimer = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TimerKey" /> class.
        /// </summary>
        /// <param name="connectionString">The site connection.</param>
        /// <param name="scheduleId">The schedule id.</param>
        /// <param name="scheduleTimer">The selected schedule timer.</param>
        public TimerKey(string connectionString, long scheduleId, ScheduleTimer scheduleTimer)
        {
            // The connection string is stored as given, with no null or empty check. OperationId
            // stays Guid.Empty here, the same value the parameterless constructor leaves.
            ConnectionString = connectionString;
            ScheduleId = scheduleId;
            ScheduleTimer = scheduleTimer;
        }

        /// <summary>
        /// Use this overload when several operations share one schedule. The operation id then
        /// tells apart keys that have the same connection string and schedule id.
        /// </summary>
        public TimerKey(string connectionString, long scheduleId, Guid operationId, ScheduleTimer scheduleTimer)
        {
            ConnectionString = connectionString;
            ScheduleId = scheduleId;
            ScheduleTimer = scheduleTimer;
            OperationId = operationId;
        }

        /// <summary>
        /// Gets or sets the connection string.
        /// </summary>
        /// <value>The connection string.</value>
        public string ConnectionString
        {
            get
            {
                return this.connectionString;
            }

            set
            {
                this.connectionString = value;
            }
        }

        /// <summary>
        /// Gets or sets the schedule id.
        /// </summary>
        /// <value>The schedule id.</value>
        public long ScheduleId
        {
            get
            {
                return this.scheduleId;
            }

            set
            {
                this.scheduleId = value;
            }
        }

        /// <summary>
        /// Defaults to Guid.Empty unless the four-argument constructor or this setter assigns a
        /// value.
        /// </summary>
        public Guid OperationId { get; set; }

        /// <summary>
        /// Gets or sets the schedule timer.
        /// </summary>
        public ScheduleTimer ScheduleTimer
        {
            get
            {
                return this.scheduleTimer;
            }

            // The setter replaces the timer reference only. It does not stop or dispose the timer
            // it replaces.
            set
            {
                this.scheduleTimer = value;
            }
        }
    }
}
