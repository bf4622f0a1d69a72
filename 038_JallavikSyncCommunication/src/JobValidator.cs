/*
 * Decides whether a dequeued job may run: it must have parameters and be Queued, or Failed with
 * fewer retries than a positive configured maximum.
 */
using Jallavik.Sync.Entities;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    public class JobValidator
    {
        public static bool isReady(Job job)
        {
            if (job != null && job.Parameters != null && (job.State == JobState.Queued || (CommonConfig.MaxQueueRetryCount() > 0 && job.State == JobState.Failed && job.RetryCount < CommonConfig.MaxQueueRetryCount())))
                return true;
            else
                return false;
        }
    }
}
