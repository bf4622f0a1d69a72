/*
 * Describes a schedule entry: name and description, start, last and next run times, the result
 * text of the last run, trigger frequency, interval and action, a UTC flag, a status, creation and
 * modification dates, and ids for itself and a parent sync. SyncRelationData uses it both for a
 * relation and for each of its profiles. The class only stores values; it neither computes
 * NextRunTime from the trigger settings nor checks that the times are in order.
 */
using System;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
    [Serializable]
    public class Schedule
    {
        /// <summary>
        /// String fields start as string.Empty, so unset names and trigger settings read as empty
        /// text rather than null.
        /// </summary>
        private string m_scheduleName = string.Empty;
        private string m_scheduleDesc = string.Empty;
        /// <summary>
        /// The start, last-run and next-run times start at DateTime.MinValue; DateCreated and
        /// DateModified have no initializer and so default to that same value.
        /// </summary>
        private DateTime m_starttime = DateTime.MinValue;
        private DateTime m_lastruntime = DateTime.MinValue;
        private string m_lastrunresult = string.Empty;
        private long m_scheduleId;
        /// <summary>
        /// Like ScheduleId, this has no initializer and reads 0 until set.
        /// </summary>
        private long m_parentSyncId;
        private string m_triggerFrequency = string.Empty;
        private string m_triggerAction = string.Empty;
        /// <summary>
        /// The flag is only stored; no property here converts any time according to it.
        /// </summary>
        private bool m_utc;
        /// <summary>
        /// A single char with no initializer, so it reads '\0' until set.
        /// </summary>
        private char m_triggerInterval;
        private DateTime m_nextruntime = DateTime.MinValue;
        private DateTime m_dateCreated;
        private DateTime m_dateModified;
        /// <summary>
        /// A new schedule reports Enabled unless Status is changed.
        /// </summary>
        private ScheduleStatus m_status = ScheduleStatus.Enabled;

        public long ScheduleId
        {
            get
            {
                return this.m_scheduleId;
            }
            set
            {
                this.m_scheduleId = value;
            }
        }

        public long ParentSyncId
        {
            get
            {
                return this.m_parentSyncId;
            }
            set
            {
                this.m_parentSyncId = value;
            }
        }

        public string ScheduleName
        {
            get
            {
                return this.m_scheduleName;
            }
            set
            {
                this.m_scheduleName = value;
            }
        }

        public string ScheduleDesc
        {
            get
            {
                return this.m_scheduleDesc;
            }
            set
            {
                this.m_scheduleDesc = value;
            }
        }

        public DateTime StartTime
        {
            get
            {
                return this.m_starttime;
            }
            set
            {
                this.m_starttime = value;
            }
        }

        public bool Utc
        {
            get
            {
                return this.m_utc;
            }
            set
            {
                this.m_utc = value;
            }
        }

        public char TriggerInterval
        {
            get
            {
                return this.m_triggerInterval;
            }
            set
            {
                this.m_triggerInterval = value;
            }
        }

        public string TriggerFrequency
        {
            get
            {
                return this.m_triggerFrequency;
            }
            set
            {
                this.m_triggerFrequency = value;
            }
        }

        public string TriggerAction
        {
            get
            {
                return this.m_triggerAction;
            }
            set
            {
                this.m_triggerAction = value;
            }
        }

        public DateTime LastRunTime
        {
            get
            {
                return this.m_lastruntime;
            }
            set
            {
                this.m_lastruntime = value;
            }
        }

        public DateTime NextRunTime
        {
            get
            {
                return this.m_nextruntime;
            }
            set
            {
                this.m_nextruntime = value;
            }
        }

        /// <summary>
        /// LastRunResult is set on its own and does not change when LastRunTime is assigned, or the
        /// other way round.
        /// </summary>
        public string LastRunResult
        {
            get
            {
                return this.m_lastrunresult;
            }
            set
            {
                this.m_lastrunresult = value;
            }
        }
        
        public DateTime DateCreated
        {
            get
            {
                return this.m_dateCreated;
            }
            set
            {
                this.m_dateCreated = value;
            }
        }
        
        public DateTime DateModified
        {
            get
            {
                return this.m_dateModified;
            }
            set
            {
                this.m_dateModified = value;
            }
        }
        
        public ScheduleStatus Status
        {
            get
            {
                return this.m_status;
            }
            set
            {
                this.m_status = value;
            }
        }

        
    }
}
