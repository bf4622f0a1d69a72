/*
 * Holds scheduled timer jobs and reports the earliest time at which any of them will run next,
 * measured from a given moment.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.FileSync.Common.Scheduler
{
    public class TimerJobList
    {
        private List<TimerJob> _List;

        public TimerJobList()
        {
            _List = new List<TimerJob>();
        }       

        public void Add(TimerJob Event)
        {
            _List.Add(Event);            
        }

        public void Clear() { _List.Clear(); }

        public DateTime NextRunTime( System.DateTime time)
        {
            // With no jobs, the loop never runs and DateTime.MaxValue is returned, which stands
            // for no run pending.
            DateTime next = System.DateTime.MaxValue;

            DateTime result;
            foreach (TimerJob e in _List)
            {
                result = e.NextRunTime(time,true);
                next = (result < next ? result : next);
            }

            return next;
        }

        public TimerJob [] Jobs
        {
            // Returns a snapshot array, so callers can't add or remove jobs through it.
            get { return _List.ToArray(); }
        }
    }
}
