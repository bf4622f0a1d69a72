namespace Jallavik.DbSync.Framework.DataSyncService {
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class DataSyncServiceClient : System.ServiceModel.ClientBase<IDataSyncService>, IDataSyncService {
        
        public DataSyncServiceClient() {
        }
        
        public DataSyncServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public DataSyncServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public DataSyncServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public DataSyncServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public void Initialize(Jallavik.DbSync.Core.SyncSessionData param, Jallavik.DbSync.Core.DataSyncRequest request) {
            base.Channel.Initialize(param, request);
        }
        
        public Jallavik.DbSync.Core.SyncServerData GetServerInfo() {
            return base.Channel.GetServerInfo();
        }
        
        public void ApplyScope(Jallavik.DbSync.Core.Enum.ScriptType[] scopeScript, bool isParallelSyncScope) {
            base.Channel.ApplyScope(scopeScript, isParallelSyncScope);
        }
        
        public bool SetupSyncProxy() {
            return base.Channel.SetupSyncProxy();
        }
        
        public void BeginSession(Microsoft.Synchronization.SyncProviderPosition position) {
            base.Channel.BeginSession(position);
        }
        
        public Jallavik.DbSync.Core.SyncBatchParameters GetKnowledge() {
            return base.Channel.GetKnowledge();
        }
        
        public Jallavik.DbSync.Core.GetChangesParameters GetChanges(uint batchSize, Microsoft.Synchronization.SyncKnowledge destinationKnowledge) {
            return base.Channel.GetChanges(batchSize, destinationKnowledge);
        }
        
        public void ApplyChanges(Microsoft.Synchronization.ConflictResolutionPolicy resolutionPolicy, Microsoft.Synchronization.ChangeBatch sourceChanges, object changeData) {
            base.Channel.ApplyChanges(resolutionPolicy, sourceChanges, changeData);
        }
        
        public bool HasUploadedBatchFile(string batchFileid, string remotePeerId) {
            return base.Channel.HasUploadedBatchFile(batchFileid, remotePeerId);
        }
        
        public void UploadBatchFile(string batchFileid, byte[] batchFile, string remotePeerId) {
            base.Channel.UploadBatchFile(batchFileid, batchFile, remotePeerId);
        }
        
        public byte[] DownloadBatchFile(string batchFileId) {
            return base.Channel.DownloadBatchFile(batchFileId);
        }
        
        public void EndSession() {
            base.Channel.EndSession();
        }
        
        public Jallavik.DbSync.Core.DataSyncSessionStatistics GetSessionStatistics() {
            return base.Channel.GetSessionStatistics();
        }
        
        public bool IsScopeApplied() {
            return base.Channel.IsScopeApplied();
        }
        
        public void UpdateScopeTable(string scopeName, string[] scopeTable) {
            base.Channel.UpdateScopeTable(scopeName, scopeTable);
        }
        
        public void UpdateServerId(int serverIndex, int maxIndex, bool resetMaxEntries) {
            base.Channel.UpdateServerId(serverIndex, maxIndex, resetMaxEntries);
        }
        
        public void Backup() {
            base.Channel.Backup();
        }
        
        public void Restore() {
            base.Channel.Restore();
        }
        
        public long RunDCC(Jallavik.DbSync.Core.ConflictRowList logs) {
            return base.Channel.RunDCC(logs);
        }
        
        public Jallavik.DbSync.Core.ConflictRowList GetConflictRows(System.Guid scopeId) {
            return base.Channel.GetConflictRows(scopeId);
        }
        
        public void Cleanup(System.Collections.Generic.Dictionary<string, object> param) {
            base.Channel.Cleanup(param);
        }
        
        public bool SetupStageProxy(string syncTable, int index) {
            return base.Channel.SetupStageProxy(syncTable, index);
        }
        
        public System.Data.DataSet GetRowCount() {
            return base.Channel.GetRowCount();
        }
        
        public int InsertBulkRows(System.Data.DataSet data) {
            return base.Channel.InsertBulkRows(data);
        }
        
        public System.Data.DataSet GetBulkRows() {
            return base.Channel.GetBulkRows();
        }
        
        public bool SetupBulkInsertProxy(string syncTable, int index) {
            return base.Channel.SetupBulkInsertProxy(syncTable, index);
        }
    }
}
