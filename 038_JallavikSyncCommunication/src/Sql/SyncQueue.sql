-- The sync job queue that the sync service's QueueManager (Jallavik.Sync.Common) reads and
-- changes, in each site database. job_type names the job's parameter type of
-- Jallavik.Sync.Entities (ProfileSyncJobParams, ContentSyncJobParams, FolderSyncJobParams,
-- LoadBalanceJobParams, PackageSyncJobParams, MultisiteSyncJobParams); parameter_xml holds the
-- job's sync request; state is a JobState (0 queued, 1 processing, 2 failed, 3 completed).
IF OBJECT_ID(N'dbo.sync_queue', N'U') IS NULL
CREATE TABLE dbo.sync_queue (
    id uniqueidentifier NOT NULL PRIMARY KEY,
    profile_id bigint NOT NULL,
    date_queued datetime NOT NULL DEFAULT GETUTCDATE(),
    state int NOT NULL DEFAULT 0,
    position bigint NOT NULL,
    retry_count int NOT NULL DEFAULT 0,
    job_type nvarchar(100) NOT NULL,
    parameter_xml nvarchar(max) NULL
);
