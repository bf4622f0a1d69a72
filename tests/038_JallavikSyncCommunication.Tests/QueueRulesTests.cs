/*
 * Checks JobValidator.isReady over job states and retry counts, and checks that JobHandlerFactory
 * maps each parameters type to its handler type. With the default maximum of three retries, a
 * failed job with two retries is still ready and one with three is not.
 */
using System;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using Xunit;

namespace Jallavik.Sync.Communication.Tests
{
    /// <summary>The rules the queue watcher runs jobs by (three retries, the default MaxQueueRetryCount).</summary>
    public class QueueRulesTests
    {
        [Theory]
        [InlineData(JobState.Queued, 0, true)]
        [InlineData(JobState.Failed, 2, true)]
        [InlineData(JobState.Failed, 3, false)]
        [InlineData(JobState.Processing, 0, false)]
        [InlineData(JobState.Completed, 0, false)]
        public void A_job_is_ready_when_queued_or_failed_with_retries_left(JobState state, int retries, bool ready)
        {
            // Parameters are set because a job without them is never ready, which would hide the
            // state and retry rules.
            var job = new Job { State = state, RetryCount = retries, Parameters = new ProfileSyncJobParams() };

            Assert.Equal(ready, JobValidator.isReady(job));
        }

        [Fact]
        public void A_job_without_parameters_is_never_ready()
        {
            Assert.False(JobValidator.isReady(new Job { State = JobState.Queued }));
            // A null job gives false rather than an exception.
            Assert.False(JobValidator.isReady(null));
        }

        [Theory]
        [InlineData(typeof(ProfileSyncJobParams), typeof(ProfileSyncJobHandler))]
        [InlineData(typeof(ContentSyncJobParams), typeof(ContentSyncJobHandler))]
        [InlineData(typeof(FolderSyncJobParams), typeof(FolderSyncJobHandler))]
        [InlineData(typeof(LoadBalanceJobParams), typeof(LoadBalanceJobHandler))]
        [InlineData(typeof(PackageSyncJobParams), typeof(PackageSyncJobHandler))]
        [InlineData(typeof(MultisiteSyncJobParams), typeof(MultisiteSyncJobHandler))]
        public void The_factory_picks_the_handler_of_the_parameters_type(Type parametersType, Type handlerType)
        {
            // The handler type is chosen from the parameters type; the same site name is passed in
            // every case.
            Assert.IsType(handlerType, JobHandlerFactory.GetHandler("site", parametersType));
        }

        [Fact]
        public void Parameters_of_any_other_type_get_no_handler()
        {
            // SyncParameters and a null type both yield a null handler rather than an exception.
            Assert.Null(JobHandlerFactory.GetHandler("site", typeof(SyncParameters)));
            Assert.Null(JobHandlerFactory.GetHandler("site", null));
        }
    }
}
