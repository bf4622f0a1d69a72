/*
 * Holds one date-time value; ProcessContentActionService wraps a group's timestamp in it to build
 * the SingleEvent for a scheduled job, and ProcessContentData inherits it as each item's action
 * time.
 */
using System;

namespace Jallavik.WindowsServices.Core.ProcessContent
{
    [Serializable]
    public class ExecTime
    {
        private DateTime _goLiveDate;
        public DateTime GoLiveDate
        {
            get
            {
                return _goLiveDate;
            }
            set
            {
                _goLiveDate = value;
            }
        }

        public ExecTime() { }

        public ExecTime(DateTime dateTime)
        {
            _goLiveDate = dateTime;
        }
    }
}
