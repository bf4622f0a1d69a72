/*
 * Loads a parallel entity scope model on a peer database. A target model, an entity id hash key,
 * peer name and peer database name are read by position, and the peer pair resolves to a
 * connection string name. A NonQueryParameter tagged LoadParallelEntityScopeModel then carries
 * these values to LoadParallelEntityScopeModelHandler.
 */
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.SyncServices
{
    static class LoadParallelEntityScopeModelAction
    {
        #region HandleRequestFromPeer
        internal static byte[] HandleRequestForPeer(object[] parameters)
        {
            byte[] result = null;

            if (parameters.Length < 4)
            {
                return result;
            }
            // The nullable conversion leaves targetModel null when index 0 is null or holds
            // anything other than a SyncScopeModel, instead of throwing.
            SyncScopeModel? targetModel = parameters[0] as SyncScopeModel?;
            string entityIdHashKey = (parameters[1] == null) ? null : parameters[1].ToString();

            string peerName = parameters[2].ToString();
            string peerDBName = parameters[3].ToString();
            string connectionName = null;
            if (!ConnStringHelper.GetConnStringName(SiteCommunicationService.SiteDbCommonData, peerName, peerDBName, out connectionName))
            {
                return result;
            }
            NonQueryParameter<LoadParallelEntityScopeModelParameter> dataSource = new NonQueryParameter<LoadParallelEntityScopeModelParameter>();
            dataSource.ConnectionStringName = connectionName;
            dataSource.DataSourceEntity.TargetModel = targetModel;
            dataSource.DataSourceEntity.EntityIdHashKey = entityIdHashKey;
            dataSource.OperationValue = NonQueryOperation.LoadParallelEntityScopeModel;

            LoadParallelEntityScopeModelResult dataResult = new LoadParallelEntityScopeModelHandler().Execute(dataSource);
            // Any non-null result is serialized; there is no success check.
            if (dataResult != null)
            {
                result = BinaryObjectSerializer<LoadParallelEntityScopeModelResult>.Serialize(dataResult);
            }

            return result;
        }
        #endregion
    }
}
