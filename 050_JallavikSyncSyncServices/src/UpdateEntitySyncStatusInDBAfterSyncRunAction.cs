/*
 * Handles a peer's request to mark a folder entity sync status as successful after a sync run. The
 * database is found by server name and database name.
 */
namespace Jallavik.Sync.SyncServices
{
	using Jallavik.FileSync.Common;
	using static Jallavik.FileSync.Common.Packages;
	using System;

	internal class UpdateEntitySyncStatusInDBAfterSyncRunAction
	{
		/// <summary>
		/// Method to update entity sync status from peer after the run completes
		/// </summary>
		/// <param name="parameters"></param>
		/// <returns></returns>
		internal static byte[] HandleRequestForPeer(object[] parameters)
		{
			if (parameters.Length < 4)
			{
				return null;
			}
			// A null profile parameter becomes 0; any other value must parse as a long, or this
			// throws.
			long packageProfileId = parameters[0] != null ? long.Parse(parameters[0].ToString()) : 0;
			Guid entitySyncStatusId = Guid.Parse(parameters[1].ToString());
			string dbServerName = parameters[2].ToString();
			string dbName = parameters[3].ToString();

			// An empty status ID leaves no record to update, so nothing is written.
			if (entitySyncStatusId != Guid.Empty)
			{
			    string connStringName;
			    // When no connection string matches the server and database names, the update is
			    // skipped without notice.
			    if (ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, dbServerName, dbName, out connStringName))
			    {
			        var queryParam = new NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter>()
			        {
			            DataSourceEntity = new InsertOrUpdatePackageEntitySyncStatusParameter()
			            {
			                EntitySyncStatus = EntitySyncStatusCode.Success,
			                EntityTypeId = EntityType.Folder,
			                ProfileId = packageProfileId,
			                EntityLastSyncDate = DateTime.UtcNow,
			                EntitySyncStatusId = entitySyncStatusId,
			            },
			            ConnectionStringName = connStringName,
			            OperationValue = NonQueryOperation.Update,
			        };

			        new InsertOrUpdatePackageEntitySyncStatusHandler().Execute(queryParam);
			    }
			}
			// Every path returns null, so the caller cannot tell whether the update ran.
			return null;
		}
	}
}
