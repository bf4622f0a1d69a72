using System;
using System.Data;
using System.Data.Common;
using Jallavik.FileSync.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.Sync.Common
{
    /// <summary>The run schedules of sync profiles (the scheduler table of a site's database).</summary>
    public class ScheduleManager
    {
        private readonly string _connectionStringName;

        /// <param name="connectionStringName">The name of the site's connection string.</param>
        public ScheduleManager(string connectionStringName)
        {
            _connectionStringName = connectionStringName;
        }

        /// <summary>
        /// Moves a recurring profile's next run one interval (its triggerinterval: hour, day, week
        /// or month) past now; one-time and unscheduled profiles keep theirs.
        /// </summary>
        public void UpdateNextRuntime(long profileId)
        {
            Database db = new DatabaseProviderFactory().Create(_connectionStringName);
            DbCommand select = db.GetSqlStringCommand("SELECT triggerinterval FROM scheduler WHERE scheduleid = @scheduleid");
            db.AddInParameter(select, "@scheduleid", DbType.Int64, profileId);
            object interval = db.ExecuteScalar(select);
            if (interval == null || interval == DBNull.Value)
            {
                return;
            }

            DateTime? next = NextRunTime(interval.ToString(), DateTime.UtcNow);
            if (next == null)
            {
                return;
            }

            DbCommand update = db.GetSqlStringCommand("UPDATE scheduler SET nextruntime = @nextruntime WHERE scheduleid = @scheduleid");
            db.AddInParameter(update, "@nextruntime", DbType.DateTime, next.Value);
            db.AddInParameter(update, "@scheduleid", DbType.Int64, profileId);
            db.ExecuteNonQuery(update);
        }

        /// <summary>The run after from for a schedule interval (ScheduleInterval's letter); null when it does not recur.</summary>
        internal static DateTime? NextRunTime(string interval, DateTime from)
        {
            switch (string.IsNullOrEmpty(interval) ? ' ' : char.ToUpperInvariant(interval.Trim()[0]))
            {
                case (char)ScheduleInterval.Hourly:
                    return from.AddHours(1);
                case (char)ScheduleInterval.Daily:
                    return from.AddDays(1);
                case (char)ScheduleInterval.Weekly:
                    return from.AddDays(7);
                case (char)ScheduleInterval.Monthly:
                    return from.AddMonths(1);
                default:
                    return null;
            }
        }
    }
}
