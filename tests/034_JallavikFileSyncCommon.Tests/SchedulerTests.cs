/*
 * Checks the ScheduleTimer: a single event fires once at its time, a job gets the arguments it was
 * added with, a throwing job is reported on Error, and a timer stopped before its event fires
 * nothing. Each test waits on a ManualResetEventSlim set by a handler that runs away from the test
 * thread, and gives up after five seconds so a lost event fails instead of hanging.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using Jallavik.FileSync.Common.Scheduler.EventManager;
using Jallavik.FileSync.Common.Scheduler.Items;
using Jallavik.FileSync.Common.Scheduler.Timers;
using Xunit;

namespace Jallavik.FileSync.Common.Tests
{
    public class SchedulerTests
    {
        [Fact]
        public void ScheduleTimerFiresASingleEventOnceAtItsTime()
        {
            var fired = new List<DateTime>();
            var done = new ManualResetEventSlim();
            // 400 ms ahead, enough for the handler to be attached and the timer started before the
            // event is due.
            DateTime eventTime = DateTime.Now.AddMilliseconds(400);

            using (var timer = new ScheduleTimer())
            {
                // The handler runs away from the test thread, so the list is locked before it is
                // added to.
                timer.Elapsed += (sender, e) => { lock (fired) fired.Add(e.EventTime); done.Set(); };
                timer.AddEvent(new SingleEvent(eventTime));
                timer.Start();

                Assert.True(done.Wait(5000), "the event did not fire");
                DateTime firedAt = DateTime.Now;
                // Waits a further 700 ms so a second firing of the same event would be caught by
                // the single-item check.
                Thread.Sleep(700);

                Assert.Single(fired);
                // The event carries its scheduled time, not the time it fired at.
                Assert.Equal(eventTime, fired[0]);
                Assert.True(firedAt >= eventTime, "the event fired before its time");
            }
        }

        [Fact]
        public void AddJobHandsTheGivenParametersToTheMethod()
        {
            var received = new List<string>();
            var done = new ManualResetEventSlim();
            Action<string> job = value => { received.Add(value); done.Set(); };

            using (var timer = new ScheduleTimer())
            {
                // The arguments after the method ("site-1" here) are handed to the method when the
                // job runs.
                timer.AddJob(new SingleEvent(DateTime.Now.AddMilliseconds(200)), job, "site-1");
                timer.Start();

                Assert.True(done.Wait(5000), "the job did not run");
                Assert.Equal(new[] { "site-1" }, received);
            }
        }

        [Fact]
        public void AJobThatThrowsReportsToTheErrorEvent()
        {
            ExceptionEventArgs error = null;
            var done = new ManualResetEventSlim();
            Action failing = () => { throw new InvalidOperationException("job failed"); };

            using (var timer = new ScheduleTimer())
            {
                timer.Error += (sender, e) => { error = e; done.Set(); };
                timer.AddJob(new SingleEvent(DateTime.Now.AddMilliseconds(200)), failing);
                timer.Start();

                Assert.True(done.Wait(5000), "no error was reported");
                // The job's exception is handed to the handler as it was thrown.
                Assert.IsType<InvalidOperationException>(error.Error);
            }
        }

        [Fact]
        public void AStoppedTimerFiresNothing()
        {
            var fired = 0;
            using (var timer = new ScheduleTimer())
            {
                timer.Elapsed += (sender, e) => Interlocked.Increment(ref fired);
                timer.AddEvent(new SingleEvent(DateTime.Now.AddMilliseconds(300)));
                timer.Start();
                // Stopped right after starting, well before the event is due in 300 ms.
                timer.Stop();
                // Sleeps past the event's time, so a firing in spite of the stop would be counted.
                Thread.Sleep(800);
            }

            Assert.Equal(0, fired);
        }
    }
}
