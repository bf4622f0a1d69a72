/*
 * Repeats a remote status call with a growing pause: before each call it sleeps the minimum
 * interval times the cycle number, capped at the maximum. The loop ends when the condition returns
 * false, the call returns BreakCallLoop, or the optional call limit is reached.
 */
using System;
using System.Threading;

namespace Jallavik.FileSync.Common
{
    public class TimedStatusRemoteCallHelper
    {
        private int _minIntervalBetweenCallsSeconds = 10;
        private int _maxIntervalBetweenCallsSeconds;
        private int? _maxCallCount;

        /// <summary>
        /// success and failed_with_error share the values of Success and TimedOut; only
        /// BreakCallLoop changes the loop.
        /// </summary>
        public enum RemoteCallMethodResult
        {
            Unknown = 0,
            Success = 1,
            BreakCallLoop = 2,
            TimedOut = 3,
            success = Success,
            failed_with_error = TimedOut
        }

        public TimedStatusRemoteCallHelper(
            int minIntervalBetweenCallsSeconds,
            int maxIntervalBetweenCallsSeconds,
            int? maxCallCount = null)
        {
            _minIntervalBetweenCallsSeconds = minIntervalBetweenCallsSeconds;
            _maxIntervalBetweenCallsSeconds = maxIntervalBetweenCallsSeconds;
            _maxCallCount = maxCallCount;
        }

        public void MakeTimedRemoteCalls(Func<bool> loopConditionMethod, Func<RemoteCallMethodResult> remoteCallMethod)
        {
            int cycleCount = 1;
            int intervalSeconds = _minIntervalBetweenCallsSeconds;
            while (loopConditionMethod.Invoke())
            {
                // With a minimum of 10 and a maximum of 30, the waits are 10, 20, 30, 30 seconds
                // and so on.
                intervalSeconds = (_minIntervalBetweenCallsSeconds * cycleCount);
                if (intervalSeconds > _maxIntervalBetweenCallsSeconds)
                {
                    intervalSeconds = _maxIntervalBetweenCallsSeconds;
                }
                // The sleep precedes the call, so even the first call waits the minimum, and the
                // calling thread is blocked throughout.
                Thread.Sleep(1000 * intervalSeconds);

                RemoteCallMethodResult res = remoteCallMethod.Invoke();
                if (res == RemoteCallMethodResult.BreakCallLoop)
                {
                    break;
                }

                cycleCount++;

                // With a limit of 3, cycleCount reaches 4 after the third call and the loop stops;
                // a limit of 0 still allows one call.
                if (_maxCallCount.HasValue && cycleCount > _maxCallCount.Value)
                {
                    break;
                }
            }
        }
    }
}
