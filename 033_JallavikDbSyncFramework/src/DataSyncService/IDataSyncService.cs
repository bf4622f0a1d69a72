namespace Jallavik.DbSync.Framework.DataSyncService {
    using System.Data;
    
    
    /// <remarks/>
[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
[System.ServiceModel.ServiceContractAttribute(Namespace="http://jallavik.com/datasync", ConfigurationName="DataSyncService.IDataSyncService", SessionMode=System.ServiceModel.SessionMode.Required)]
public interface IDataSyncService {
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/InitializeDataSyncFaultExceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(Action="http://jallavik.com/datasync/IDataSyncService/Initialize", ReplyAction="http://jallavik.com/datasync/IDataSyncService/InitializeResponse")]
        void Initialize(Jallavik.DbSync.Core.SyncSessionData param, Jallavik.DbSync.Core.DataSyncRequest request);
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/GetServerInfoDataSyncFaultExceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/GetServerInfo", ReplyAction="http://jallavik.com/datasync/IDataSyncService/GetServerInfoResponse")]
        Jallavik.DbSync.Core.SyncServerData GetServerInfo();
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/ApplyScope")]
        void ApplyScope(Jallavik.DbSync.Core.Enum.ScriptType[] scopeScript, bool isParallelSyncScope);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/SetupSyncProxy", ReplyAction="http://jallavik.com/datasync/IDataSyncService/SetupSyncProxyResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/SetupSyncProxyDataSyncFaultExceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        bool SetupSyncProxy();
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/BeginSession", ReplyAction="http://jallavik.com/datasync/IDataSyncService/BeginSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/BeginSessionDataSyncFaultExceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        void BeginSession(Microsoft.Synchronization.SyncProviderPosition position);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/GetKnowledge", ReplyAction="http://jallavik.com/datasync/IDataSyncService/GetKnowledgeResponse")]
        Jallavik.DbSync.Core.SyncBatchParameters GetKnowledge();
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.ChangeBatch))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.ScriptType))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.DataSyncSessionStatistics))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SessionEventMessage))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SessionEvents))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SyncSessionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SyncSessionParam))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.DataSyncRequest))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SyncServerData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConfigurationData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ScopeTableCollection))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ScopeTable))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ScopeColumnCollection))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ScopeColumn))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SyncBatchParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConflictRowList))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConflictRow))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConflictKeyValue[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConflictKeyValue))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.Data.DbSyncContext))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.Data.DbSyncScopeProgress))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.Data.DbSyncTableProgress[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.Data.DbSyncTableProgress))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.ConflictResolutionPolicy))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(System.Collections.Generic.Dictionary<string, string[]>))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(string[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(System.Collections.Generic.Dictionary<string, object>))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(System.Data.SqlDbType))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.ConflictPolicy))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.Direction))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.SyncScopeProvider))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.ConnectionMode))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.TombstoneUnit))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.ScriptType[]))]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/GetChanges", ReplyAction="http://jallavik.com/datasync/IDataSyncService/GetChangesResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(System.Exception))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.CmsVersion))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.SyncSessionStatistics))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.ForgottenKnowledge))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.SyncKnowledge))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.SyncIdFormatGroup))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.SyncProviderPosition))]
        Jallavik.DbSync.Core.GetChangesParameters GetChanges(uint batchSize, Microsoft.Synchronization.SyncKnowledge destinationKnowledge);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ScopeColumnCollection))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.TombstoneUnit))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.DataSyncSessionStatistics))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.ConnectionMode))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SessionEvents))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SyncSessionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SyncSessionParam))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.DataSyncRequest))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SyncServerData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConfigurationData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ScopeTableCollection))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ScopeTable))]
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/ApplyChanges")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ScopeColumn))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SyncBatchParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.GetChangesParameters))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConflictRowList))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConflictRow))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConflictKeyValue[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.ConflictKeyValue))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.Data.DbSyncContext))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.Data.DbSyncScopeProgress))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.Data.DbSyncTableProgress[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.Data.DbSyncTableProgress))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.SessionEventMessage))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.ScriptType[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.ScriptType))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(System.Exception))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.FileSync.Common.CmsVersion))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.SyncSessionStatistics))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.ForgottenKnowledge))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.SyncKnowledge))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.SyncIdFormatGroup))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.SyncProviderPosition))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.ChangeBatch))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Microsoft.Synchronization.ConflictResolutionPolicy))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(System.Collections.Generic.Dictionary<string, string[]>))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(string[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(System.Collections.Generic.Dictionary<string, object>))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(System.Data.SqlDbType))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.ConflictPolicy))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.Direction))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Core.Enum.SyncScopeProvider))]
        void ApplyChanges(Microsoft.Synchronization.ConflictResolutionPolicy resolutionPolicy, Microsoft.Synchronization.ChangeBatch sourceChanges, object changeData);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/HasUploadedBatchFile", ReplyAction="http://jallavik.com/datasync/IDataSyncService/HasUploadedBatchFileResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/HasUploadedBatchFileDataSyncFaultExce" +
            "ptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        bool HasUploadedBatchFile(string batchFileid, string remotePeerId);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/UploadBatchFile", ReplyAction="http://jallavik.com/datasync/IDataSyncService/UploadBatchFileResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/UploadBatchFileDataSyncFaultExceptionF" +
            "ault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        void UploadBatchFile(string batchFileid, byte[] batchFile, string remotePeerId);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/DownloadBatchFile", ReplyAction="http://jallavik.com/datasync/IDataSyncService/DownloadBatchFileResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/DownloadBatchFileDataSyncFaultExcepti" +
            "onFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        byte[] DownloadBatchFile(string batchFileId);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/EndSession", ReplyAction="http://jallavik.com/datasync/IDataSyncService/EndSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/EndSessionDataSyncFaultException" +
            "Fault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        void EndSession();
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/GetSessionStatistics", ReplyAction="http://jallavik.com/datasync/IDataSyncService/GetSessionStatisticsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/GetSessionStatisticsDataSyncFaultE" +
            "xceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        Jallavik.DbSync.Core.DataSyncSessionStatistics GetSessionStatistics();
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/IsScopeApplied", ReplyAction="http://jallavik.com/datasync/IDataSyncService/IsScopeAppliedResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/IsScopeAppliedDataSyncFaultEx" +
            "ceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        bool IsScopeApplied();
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/UpdateScopeTable", ReplyAction="http://jallavik.com/datasync/IDataSyncService/UpdateScopeTableResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/UpdateScopeTableDataSyncFaultEx" +
            "ceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        void UpdateScopeTable(string scopeName, string[] scopeTable);
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/UpdateServerIdDataSyncFaultExcep" +
            "tionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/UpdateServerId", ReplyAction="http://jallavik.com/datasync/IDataSyncService/UpdateServerIdResponse")]
        void UpdateServerId(int serverIndex, int maxIndex, bool resetMaxEntries);
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/BackupDataSyncFaultException" +
            "Fault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/Backup", ReplyAction="http://jallavik.com/datasync/IDataSyncService/BackupResponse")]
        void Backup();
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/Restore", ReplyAction="http://jallavik.com/datasync/IDataSyncService/RestoreResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/RestoreDataSyncFaultExceptio" +
            "nFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        void Restore();
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/RunDCCDataSyncFaultExceptionFau" +
            "lt", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/RunDCC", ReplyAction="http://jallavik.com/datasync/IDataSyncService/RunDCCResponse")]
        long RunDCC(Jallavik.DbSync.Core.ConflictRowList logs);
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/GetConflictRowsDataSyncFaultExc" +
            "eptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/GetConflictRows", ReplyAction="http://jallavik.com/datasync/IDataSyncService/GetConflictRowsResponse")]
        Jallavik.DbSync.Core.ConflictRowList GetConflictRows(System.Guid scopeId);
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/CleanupDataSyncFaultExc" +
            "eptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsTerminating=true, IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/Cleanup", ReplyAction="http://jallavik.com/datasync/IDataSyncService/CleanupResponse")]
        void Cleanup(System.Collections.Generic.Dictionary<string, object> param);
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/SetupStageProxyDataSyncFault" +
            "ExceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/SetupStageProxy", ReplyAction="http://jallavik.com/datasync/IDataSyncService/SetupStageProxyResponse")]
        bool SetupStageProxy(string syncTable, int index);
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/GetRowCountDataSyncFaultEx" +
            "ceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/GetRowCount", ReplyAction="http://jallavik.com/datasync/IDataSyncService/GetRowCountResponse")]
        System.Data.DataSet GetRowCount();
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/InsertBulkRows", ReplyAction="http://jallavik.com/datasync/IDataSyncService/InsertBulkRowsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/InsertBulkRowsDataSyncFaultEx" +
            "ceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        int InsertBulkRows(System.Data.DataSet data);
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/GetBulkRowsDataSyncFaultEx" +
            "ceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/GetBulkRows", ReplyAction="http://jallavik.com/datasync/IDataSyncService/GetBulkRowsResponse")]
        System.Data.DataSet GetBulkRows();
        
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.DbSync.Core.DataSyncFaultException), Action="http://jallavik.com/datasync/IDataSyncService/SetupBulkInsertProxyDataSyncFau" +
            "ltExceptionFault", Name="DataSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.DbSync.Core")]
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://jallavik.com/datasync/IDataSyncService/SetupBulkInsertProxy", ReplyAction="http://jallavik.com/datasync/IDataSyncService/SetupBulkInsertProxyResponse")]
        bool SetupBulkInsertProxy(string syncTable, int index);
    }
}
