using Jallavik.Sync.Entities;

namespace Jallavik.Sync.Communication
{
    /// <summary>Runs one queued job.</summary>
    public interface IJobHandler
    {
        void Process(Job job);
    }

    /// <summary>
    /// A handler of one kind of queued job, for the site whose connection string (by name) holds
    /// the queue.
    /// </summary>
    public abstract class JobHandler : IJobHandler
    {
        protected JobHandler(string ConnectionStringName)
        {
            this.ConnectionStringName = ConnectionStringName;
        }

        /// <summary>The name of the site's connection string.</summary>
        public string ConnectionStringName { get; private set; }

        public abstract void Process(Job job);
    }
}
