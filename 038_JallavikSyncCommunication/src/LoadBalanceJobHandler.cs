/*
 * Handles load-balance jobs; like the other handlers, it is built with a connection string name
 * that it passes to the JobHandler base.
 */
namespace Jallavik.Sync.Communication
{
    using Jallavik.FileSync.Common;
    using Jallavik.Sync.Common;
    using Jallavik.Sync.Entities;
    using Jallavik.Sync.Framework;

    public class LoadBalanceJobHandler : JobHandler
    {
        public LoadBalanceJobHandler(string ConnectionStringName)
            : base(ConnectionStringName)
        {
        }

        public override void Process(Job job)
        {
            var parameters = job.Parameters;
        }
    }
}
