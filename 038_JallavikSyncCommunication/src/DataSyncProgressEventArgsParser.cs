namespace Jallavik.Sync.Communication
{
    using Jallavik.Cms.CoreService;
    using Jallavik.DbSync.Core;

    /// <summary>Reads the progress of a database sync out of its progress event.</summary>
    internal static class DataSyncProgressEventArgsParser
    {
        /// <summary>The completed share of the work, in percent (0 while the total is not known).</summary>
        internal static long GetPercentCompletedWork(DataSyncProgressEventArgs e)
        {
            if (e == null || e.TotalWork <= 0)
            {
                return 0;
            }

            return e.CompletedWork * 100 / e.TotalWork;
        }

        /// <summary>The progress as the sync strategies see it.</summary>
        internal static DatabaseSyncProgress ToDatabaseSyncProgressInstance(this DataSyncProgressEventArgs e)
        {
            return new DatabaseSyncProgress { TotalWork = e.TotalWork, CompletedWork = e.CompletedWork, Log = e.Log };
        }
    }
}
