using System;
using System.Data;
using System.Data.Common;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.Sync.Common
{
    /// <summary>Reads sync profiles (rows of the scheduler table) of a site's database.</summary>
    public class ProfileManager
    {
        private readonly string _connectionStringName;

        /// <param name="connectionStringName">The name of the site's connection string.</param>
        public ProfileManager(string connectionStringName)
        {
            _connectionStringName = connectionStringName;
        }

        /// <summary>
        /// The profile, or null when it does not exist or the database cannot be read (the error is
        /// logged).
        /// </summary>
        public ProfileEntity GetProfile(long profileId)
        {
            try
            {
                Database db = new DatabaseProviderFactory().Create(_connectionStringName);
                DbCommand command = db.GetSqlStringCommand("SELECT lastrunresult FROM scheduler WHERE scheduleid = @scheduleid");
                db.AddInParameter(command, "@scheduleid", DbType.Int64, profileId);
                using (IDataReader reader = db.ExecuteReader(command))
                {
                    if (!reader.Read())
                    {
                        return null;
                    }

                    return new ProfileEntity { LastRunResult = reader.IsDBNull(0) ? string.Empty : reader.GetString(0) };
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(string.Format("Could not read sync profile {0}.", profileId), ex);
                return null;
            }
        }
    }
}
