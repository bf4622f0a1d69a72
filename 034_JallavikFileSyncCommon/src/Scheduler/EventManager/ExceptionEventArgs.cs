/*
 * Event arguments carrying an exception together with an event time.
 */
using System;

namespace Jallavik.FileSync.Common.Scheduler.EventManager
{
    [Serializable]
    public class ExceptionEventArgs : EventArgs
    {
        public DateTime EventTime;
        public Exception Error;

        public ExceptionEventArgs(DateTime eventTime, Exception e)
        {
            EventTime = eventTime;
            Error = e;
        }
    }
}
