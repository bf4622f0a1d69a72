using System;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;

namespace Jallavik.Cms.Sync.Client
{
    /// <summary>
    /// Base schedule holding a UTC start time, a frequency string and a recurrence interval;
    /// NextRunTime is stored as given and is not computed here.
    /// </summary>
    public class Schedule
    {
        #region Public Properties

        /// <summary>
        /// The cron values start time
        /// </summary>
        protected DateTime _startTime;

        /// <summary>
        /// The cron values for defined frequency
        /// </summary>
        protected string _frequency;

        /// <summary>
        /// The cron recurring type
        /// </summary>
        public ScheduleInterval Recurrence { get; set; }

        /// <summary>
        ///  Caculated property that contains the next run time for a cron syntax
        /// </summary>
        public DateTime NextRunTime { get; set; }

        #endregion

	
        #region Public Virtual Properties

        /// <summary>
        /// This sets the default starttime for calculating all cron.  Dates and times are expresed in UTC.
        /// </summary>
        public virtual DateTime StartTime
        {
            get
            {
                return _startTime;
            }
            set
            {
                _startTime = value;
            }
        }

        public virtual string Frequency
        {
            get
            {
                return _frequency;
            }
            set
            {
                _frequency = value;
            }
        }

        #endregion

        public Schedule()
        {
            // Defaults to the current UTC time; callers that set StartTime should also use UTC.
            _startTime = DateTime.UtcNow;
            // Empty frequency marks a schedule with no frequency set; subclasses replace it.
            _frequency = string.Empty;
        }
    }
}
