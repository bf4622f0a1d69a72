using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.Sync.Common
{
    /// <summary>
    /// The sync job queue of a site, in its database's sync_queue table (Sql/SyncQueue.sql): one
    /// row a job, its parameters stored as their type's name and the job's serialized request.
    /// Jobs run in the order of their position.
    /// </summary>
    public class QueueManager
    {
        private const string SelectJobs = "SELECT id, profile_id, date_queued, state, position, retry_count, job_type, parameter_xml FROM sync_queue";

        private readonly string _connectionStringName;

        /// <param name="connectionStringName">The name of the site's connection string.</param>
        public QueueManager(string connectionStringName)
        {
            _connectionStringName = connectionStringName;
        }

        /// <summary>All jobs of the queue, in queue order.</summary>
        public List<Job> GetList()
        {
            Database db = CreateDatabase();
            return ReadJobs(db, db.GetSqlStringCommand(SelectJobs + " ORDER BY position"));
        }

        public Job GetItem(Guid id)
        {
            Database db = CreateDatabase();
            DbCommand command = db.GetSqlStringCommand(SelectJobs + " WHERE id = @id");
            db.AddInParameter(command, "@id", DbType.Guid, id);
            List<Job> jobs = ReadJobs(db, command);
            return jobs.Count > 0 ? jobs[0] : null;
        }

        /// <summary>
        /// The first job in queue order that is queued or has failed; null when there is none. The
        /// job stays in the queue: the caller decides (JobValidator) whether it runs.
        /// </summary>
        public Job Dequeue()
        {
            Database db = CreateDatabase();
            DbCommand command = db.GetSqlStringCommand(SelectJobs + " WHERE state IN (@queued, @failed) ORDER BY position");
            db.AddInParameter(command, "@queued", DbType.Int32, (int)JobState.Queued);
            db.AddInParameter(command, "@failed", DbType.Int32, (int)JobState.Failed);
            List<Job> jobs = ReadJobs(db, command);
            return jobs.Count > 0 ? jobs[0] : null;
        }

        public void UpdateJobStatus(Guid id, JobState state)
        {
            Database db = CreateDatabase();
            DbCommand command = db.GetSqlStringCommand("UPDATE sync_queue SET state = @state WHERE id = @id");
            db.AddInParameter(command, "@state", DbType.Int32, (int)state);
            db.AddInParameter(command, "@id", DbType.Guid, id);
            db.ExecuteNonQuery(command);
        }

        public void UpdateJobItem(Guid id, int retrycount, JobState state)
        {
            Database db = CreateDatabase();
            DbCommand command = db.GetSqlStringCommand("UPDATE sync_queue SET state = @state, retry_count = @retry_count WHERE id = @id");
            db.AddInParameter(command, "@state", DbType.Int32, (int)state);
            db.AddInParameter(command, "@retry_count", DbType.Int32, retrycount);
            db.AddInParameter(command, "@id", DbType.Guid, id);
            db.ExecuteNonQuery(command);
        }

        /// <summary>Moves the job to the given place; the jobs from there on move one place back.</summary>
        public void ChangePositionOfJob(Guid id, long position)
        {
            Database db = CreateDatabase();
            DbCommand command = db.GetSqlStringCommand(
                "UPDATE sync_queue SET position = position + 1 WHERE position >= @position AND id <> @id; " +
                "UPDATE sync_queue SET position = @position WHERE id = @id");
            db.AddInParameter(command, "@position", DbType.Int64, position);
            db.AddInParameter(command, "@id", DbType.Guid, id);
            db.ExecuteNonQuery(command);
        }

        /// <summary>Takes the job out of the queue; the state it ends in is logged.</summary>
        public void RemoveJobFromQueue(Guid id, JobState state)
        {
            Database db = CreateDatabase();
            DbCommand command = db.GetSqlStringCommand("DELETE FROM sync_queue WHERE id = @id");
            db.AddInParameter(command, "@id", DbType.Guid, id);
            db.ExecuteNonQuery(command);
            DebugWriter.WriteLine(WriterCategories.Queuing, string.Format("Removed job {0} from the queue ({1}).", id, state));
        }

        private Database CreateDatabase()
        {
            return new DatabaseProviderFactory().Create(_connectionStringName);
        }

        private static List<Job> ReadJobs(Database db, DbCommand command)
        {
            List<Job> jobs = new List<Job>();
            using (IDataReader reader = db.ExecuteReader(command))
            {
                while (reader.Read())
                {
                    Job job = new Job();
                    job.Id = reader.GetGuid(0);
                    job.ProfileId = reader.GetInt64(1);
                    job.DateQueued = reader.GetDateTime(2);
                    job.State = (JobState)reader.GetInt32(3);
                    job.Position = reader.GetInt64(4);
                    job.RetryCount = reader.GetInt32(5);
                    job.Parameters = CreateParameters(reader.GetString(6));
                    job.Parameters.SerializedParameterXml = reader.IsDBNull(7) ? null : reader.GetString(7);
                    jobs.Add(job);
                }
            }

            return jobs;
        }

        /// <summary>The parameters of a job type, by the type's name (ProfileSyncJobParams, ...).</summary>
        private static SyncParameters CreateParameters(string jobType)
        {
            Type type = typeof(Job).Assembly.GetType(typeof(Job).Namespace + "." + jobType, true);
            return (SyncParameters)Activator.CreateInstance(type);
        }
    }
}
