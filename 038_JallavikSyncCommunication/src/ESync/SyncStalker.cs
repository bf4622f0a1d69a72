using Jallavik.FileSync.Common;
using System;
using System.Threading;

namespace Jallavik.Sync.Communication.ESync
{
    public class SyncStalker
    {
        #region Fields

        /// <summary>
        /// The timer variable used to monitor 
        /// </summary>
        private ReliableTimer _timer;

        /// <summary>
        /// The ESync profile action.
        /// </summary>
        private SyncProfileActions _profileAction;

        /// <summary>
        /// data and time for the email sent last time. 
        /// </summary>
        private DateTime _lastSent;

        /// <summary>
        /// The number of minutes to wait before sending email again
        /// </summary>
        private int _resendEmailAfter = 15;
        #endregion Fields

        /// <summary>
        /// Initializes a new instance of the <see cref="SyncStalker"/> class.
        /// </summary>
        /// <param name="objectState">State of the object: which is assumed to be the sync profile action.</param>
        public SyncStalker(object objectState)
        {
            // A state that is not a sync profile action leaves the field null; the callback then
            // returns early on every tick and no email is ever sent.
            _profileAction = objectState as SyncProfileActions;
            _timer = new ReliableTimer(0);
            _timer.CallBack = TimerCallback;
            // Five minutes in milliseconds (5 × 60 × 1000 = 300000).
            _timer.Interval = 5 * 60 * 1000;
        }

        /// <summary>
        /// Starts watching ESync 
        /// </summary>
        public void Start()
        {
           _timer.Start(_profileAction);
        }

        /// <summary>
        /// Stops monitoring ESync
        /// </summary>
        public void Stop()
        {
            _timer.Stop();
        }

        /// <summary>
        /// The backend timer thread, which wakes up after specified interval and scan ESync content for workitems process 
        /// longer than configured period.
        /// </summary>
        /// <param name="obj">The object transferred from ESync action.</param>
        private void TimerCallback(object obj)
        {
            // The field is overwritten from the timer state on each tick, so the action passed to
            // Start wins over the one given to the constructor.
            _profileAction = obj as SyncProfileActions;
            if (_profileAction == null) return;
            // On the first tick the default last-sent time is far in the past, so an email goes
            // out at once; after that, with five-minute ticks and a 15-minute gap, sends come at
            // most every 20 minutes.
            if (DateTime.UtcNow.Subtract(_lastSent).TotalMinutes > _resendEmailAfter)
            {
                // The stored time comes from the sender's return value, so the resend gap depends
                // on what that method reports.
                _lastSent = EmailNotificationSender.SendSyncLongRunningEmail(_profileAction);
            }
        }
    }
}
