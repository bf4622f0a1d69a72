namespace Jallavik.FileSync.Common
{
	using System;
	using System.Data;
	using System.Data.Common;
	using System.Data.SqlClient;
	using Microsoft.Practices.EnterpriseLibrary.Data;

	/// <summary>
	/// provides Legacy Sync database access to increase performance, should never return entity clsses, only primitives
	/// </summary>
	public static class LegacySyncDBProvider
	{
		#region sql commands

		private const string SqlisFolderInMultisite = "SELECT COUNT(folder_id) FROM content_folder_tbl WHERE folder_id = @folderId " +
											   "AND ( site_id = @multisiteFolderId OR site_id = 0 )";
		private const string SqlProfileHasLastRunTime = "SELECT COUNT(*) FROM scheduler WHERE scheduleid=@scheduleId AND lastruntime IS NOT NULL";
		private const string SqlDelteRelationship = "sync_DeleteRelationship";

		#endregion sql commands

		#region Public methods

		/// <summary>checks specified folder to see if it resides in multisite</summary>
		/// <param name="folderId">The folder id to be checked</param>
		/// <param name="multisiteFolderId">The id of the folder usually acquired from taxonomy. This is the threshold, parent folders of this id are never deemed as child of multisite</param>
		/// <returns>true, if folder containing folder w/ specified id is/resides in multisite</returns>
		public static bool IsFolderInMultisite(long folderId, long multisiteFolderId)
		{
			bool result;
			// Uses the configured connection string directly rather than a named Enterprise
			// Library database.
			using (SqlConnection conn = new SqlConnection(LegacySyncConfig.ConnectionString))
			{
				using (SqlCommand cmd = conn.CreateCommand())
				{
					cmd.CommandText = SqlisFolderInMultisite;
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.Add("@folderId", SqlDbType.BigInt).Value = folderId;
					cmd.Parameters.Add("@multisiteFolderId", SqlDbType.BigInt).Value = multisiteFolderId;
					conn.Open();
					int count = LegacyDataParser.GetInt32(cmd.ExecuteScalar(), 0);
					result = count > 0;
				}
			}
			return result;
		}

		/// <summary>figures out if profile ever ran before</summary>
		/// <param name="scheduleId">The id of the sync profile</param>
		/// <param name="connStringName">connection string name</param>
		/// <returns>true,.. yeah you got it</returns>
		public static bool? HasProfileBeenRunBefore(long scheduleId, string connStringName)
		{
			try
			{
				DatabaseProviderFactory factory = new DatabaseProviderFactory();
				Database db = factory.Create(connStringName);
				DbCommand command = db.GetSqlStringCommand(SqlProfileHasLastRunTime);
				db.AddInParameter(command, "@scheduleId", DbType.Int64, scheduleId);
				object resultObj = db.ExecuteScalar(command);
				if (resultObj != null)
				{
					// COUNT(*) comes back as an Int32, so the as-cast works; any other numeric
					// type would count as false.
					int? result = resultObj as int?;
					if (result != null && result.Value > 0)
						return true;
					else
						return false;
				}
			}
			catch (Exception exp)
			{
				ConsoleWriter.WriteLine(exp, scheduleId, connStringName);
			}

			// Null means the answer could not be found, so callers must tell it apart from false.
			return null;
		}

		/// <summary>deletes the relationship of scheduleid</summary>
		/// <param name="scheduleId">The id of the sync profile</param>
		/// <param name="connStringName">connection string name</param>
		public static void DeleteRelationship(long scheduleId, string connStringName)
		{
			try
			{
				DatabaseProviderFactory factory = new DatabaseProviderFactory();
				Database db = factory.Create(connStringName);
				DbCommand command = db.GetStoredProcCommand(SqlDelteRelationship);
				// The schedule id is passed as the relationship id.
				db.AddInParameter(command, "@p_relationshipid", DbType.Int64, scheduleId);
				db.ExecuteNonQuery(command);
			}
			catch (Exception exp)
			{
				// Failures are only logged, so callers get no sign that nothing was deleted.
				ConsoleWriter.WriteLine(exp, scheduleId, connStringName);
			}
		}
		#endregion Public methods
	}
}
