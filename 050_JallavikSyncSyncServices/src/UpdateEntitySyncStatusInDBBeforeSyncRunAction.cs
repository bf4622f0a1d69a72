/*
 * Handles a peer's request, made when a folder run is queued, to mark the package profile's folder
 * entity as in progress in the calling server's database. It returns the status ID that the update
 * produced.
 */
namespace Jallavik.Sync.SyncServices
{
	using Jallavik.FileSync.Common;
	using static Jallavik.FileSync.Common.Packages;
	using System.Data;

	internal class UpdateEntitySyncStatusInDBBeforeSyncRunAction
	{
		/// <summary>
		/// Method to update the entity sync status in the db when queing the folder run from the calling server
		/// </summary>
		/// <param name="parameters"></param>
		/// <returns></returns>
		internal static byte[] HandleRequestForPeer(object[] parameters)
		{
			// With fewer than three parameters this returns null instead of a serialized result.
			if (parameters.Length < 3)
			{
				return null;
			}

			long packageProfileId = parameters[0] != null ? long.Parse(parameters[0].ToString()) : 0;			
			string callingDbServerName = parameters[1].ToString();
			string callingDbName = parameters[2].ToString();
			
			EntitySyncStatusIds entitySyncStatusIds = new EntitySyncStatusIds();

			string connStringName;
			if (ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, callingDbServerName, callingDbName, out connStringName))
			{
			    // Unlike the after-run update, no EntitySyncStatusId or sync date is passed; the
			    // ID comes back in the result instead.
			    NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter> queryParam = new NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter>()
			    {
			        DataSourceEntity = new InsertOrUpdatePackageEntitySyncStatusParameter()
			        {
			            EntitySyncStatus = EntitySyncStatusCode.InProgress,
			            EntityTypeId = EntityType.Folder,
			            ProfileId = packageProfileId
			        },
			        ConnectionStringName = connStringName,
			        OperationValue = NonQueryOperation.Update,
			    };

			    InsertOrUpdatePackageEntitySyncStatusResult queryResult = new InsertOrUpdatePackageEntitySyncStatusHandler().Execute(queryParam);

			    // The ID is taken from the first result row only when the handler reports success
			    // and returned at least one row; otherwise RemoteEntitySyncStatusId keeps its
			    // default.
			    if (queryResult.IsSuccessful() && queryResult.ExecutionResults != null && queryResult.ExecutionResults.Count > 0)
			    {
			        entitySyncStatusIds.RemoteEntitySyncStatusId = queryResult.ExecutionResults[0].EntitySyncStatusId;
			    }
			}
			// A serialized object is returned even when no connection string was found or the
			// update did not succeed.
			return BinaryObjectSerializer<DataSet>.Serialize(entitySyncStatusIds);
		}
	}
}
