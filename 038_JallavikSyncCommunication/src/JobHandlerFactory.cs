/*
 * Maps a job parameter type to the handler that processes it, and gives each handler the same
 * connection string name.
 */
namespace Jallavik.Sync.Communication
{
    using System;

    using Jallavik.Sync.Entities;

    public class JobHandlerFactory
    {
        /// <summary>
        /// Types are compared for exact equality, so a subclass of a parameter type matches no
        /// branch; for example, FolderSyncJobParams yields a FolderSyncJobHandler.
        /// </summary>
        public static IJobHandler GetHandler(string ConnectionStringName, Type jobType)
        {
            if (jobType == typeof(ProfileSyncJobParams))
            {
                return new ProfileSyncJobHandler(ConnectionStringName);
            }
            else if (jobType == typeof(ContentSyncJobParams))
            {
                return new ContentSyncJobHandler(ConnectionStringName);
            }
            else if (jobType == typeof(FolderSyncJobParams))
            {
                return new FolderSyncJobHandler(ConnectionStringName);
            }
            else if (jobType == typeof(LoadBalanceJobParams))
            {
                return new LoadBalanceJobHandler(ConnectionStringName);
            }
            else if (jobType == typeof(PackageSyncJobParams))
            {
                return new PackageSyncJobHandler(ConnectionStringName);
            }
            else if (jobType == typeof(MultisiteSyncJobParams))
            {
                return new MultisiteSyncJobHandler(ConnectionStringName);
            }
            else
            {
                // An unrecognised type, or a null jobType, returns null instead of throwing, so
                // callers must check the result before calling Process.
                return null;
            }
        }
    }
}
