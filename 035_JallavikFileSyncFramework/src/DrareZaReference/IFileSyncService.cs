namespace Jallavik.FileSync.Framework.DrareZaReference {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://vendor.example/filesyncservice", ConfigurationName="DrareZaReference.IFileSyncService", SessionMode=System.ServiceModel.SessionMode.Required)]
    public interface IFileSyncService {
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://vendor.example/filesyncservice/IFileSyncService/CreateProviderForClassicSyncSession")]
        void CreateProviderForClassicSyncSession(Jallavik.FileSync.Common.BasicSyncProfile syncParams, Jallavik.FileSync.Common.FolderToSync folderToSync, Microsoft.Synchronization.Files.FileSyncOptions options, string localFolderPath, string remoteFolderPath);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, Action="http://vendor.example/filesyncservice/IFileSyncService/CreateProviderForHashModeSyncSession")]
        void CreateProviderForHashModeSyncSession(Jallavik.FileSync.Common.BasicSyncProfile syncParams, Jallavik.FileSync.Common.FolderToSync folderToSync, Microsoft.Synchronization.Files.Extended.FileSyncOptions options, string localFolderPath, string remoteFolderPath);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/CreateProviderForSyncSessionCallCompleted", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/CreateProviderForSyncSessionCallCompletedResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/CreateProviderForSyncSessionCallCompletedFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        bool CreateProviderForSyncSessionCallCompleted(Jallavik.FileSync.Common.BasicSyncProfile syncParams);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetClassicIdFormats", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetClassicIdFormatsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetClassicIdFormatsFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        Microsoft.Synchronization.SyncIdFormatGroup GetClassicIdFormats();
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeIdFormats", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeIdFormatsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeIdFormatsFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        Microsoft.Synchronization.Extended.SyncIdFormatGroup GetHashModeIdFormats();
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/BeginClassicSession", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/BeginClassicSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/BeginClassicSessionFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        void BeginClassicSession(Microsoft.Synchronization.SyncProviderPosition position, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/BeginHashModeSession", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/BeginHashModeSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/BeginHashModeSessionFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        void BeginHashModeSession(Microsoft.Synchronization.Extended.SyncProviderPosition position, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/EndClassicSession", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/EndClassicSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/EndClassicSessionFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        void EndClassicSession(Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/EndHashModeSession", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/EndHashModeSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/EndHashModeSessionFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        void EndHashModeSession(Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/BiDirectionalEndClassicSession", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/BiDirectionalEndClassicSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/BiDirectionalEndClassicSessionFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        void BiDirectionalEndClassicSession(Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/BiDirectionalEndHashModeSession", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/BiDirectionalEndHashModeSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/BiDirectionalEndHashModeSessionFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        void BiDirectionalEndHashModeSession(Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeLowerBound, Microsoft.Synchronization.Extended.SyncId forgottenKnowledgeRecoveryRangeUpperBound, byte[] changeApplierInfo);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetClassicChangeBatch", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetClassicChangeBatchResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetClassicChangeBatchFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        Jallavik.FileSync.Common.ClassicGetChangeBatchReturnData GetClassicChangeBatch(Jallavik.FileSync.Common.ClassicGetChangeBatchData request);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeChangeBatch", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeChangeBatchResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeChangeBatchFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        Jallavik.FileSync.Common.HashModeGetChangeBatchReturnData GetHashModeChangeBatch(Jallavik.FileSync.Common.HashModeGetChangeBatchData request);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetClassicSyncBatchParameters", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetClassicSyncBatchParametersResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetClassicSyncBatchParametersFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="batchSize")]
        uint GetClassicSyncBatchParameters(out Microsoft.Synchronization.SyncKnowledge knowledge);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeSyncBatchParameters", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeSyncBatchParametersResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeSyncBatchParametersFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        [return: System.ServiceModel.MessageParameterAttribute(Name="batchSize")]
        uint GetHashModeSyncBatchParameters(out Microsoft.Synchronization.Extended.SyncKnowledge knowledge);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/ProcessClassicChangeBatch")]
        void ProcessClassicChangeBatch(Jallavik.FileSync.Common.ClassicProcessChangeBatchData request);
        
        [System.ServiceModel.OperationContractAttribute(IsOneWay=true, IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/ProcessHashModeChangeBatch")]
        void ProcessHashModeChangeBatch(Jallavik.FileSync.Common.HashModeProcessChangeBatchData request);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetClassicSyncStatus", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetClassicSyncStatusResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetClassicSyncStatusFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        Jallavik.FileSync.Common.ClassicProcessChangeBatchReturnData GetClassicSyncStatus(Jallavik.FileSync.Common.ClassicProcessChangeBatchData request);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeSyncStatus", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeSyncStatusResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetHashModeSyncStatusFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        Jallavik.FileSync.Common.HashModeProcessChangeBatchReturnData GetHashModeSyncStatus(Jallavik.FileSync.Common.HashModeProcessChangeBatchData request);
        
        [System.ServiceModel.OperationContractAttribute(IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/GetPreview", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/GetPreviewResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/GetPreviewFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        System.Collections.Generic.Dictionary<string, string> GetPreview();
        
        [System.ServiceModel.OperationContractAttribute(IsTerminating=true, IsInitiating=false, Action="http://vendor.example/filesyncservice/IFileSyncService/CloseSession", ReplyAction="http://vendor.example/filesyncservice/IFileSyncService/CloseSessionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Jallavik.FileSync.Common.FileSyncFaultException), Action="http://vendor.example/filesyncservice/IFileSyncService/CloseSessionFileSyncFaultExceptionFault", Name="FileSyncFaultException", Namespace="http://schemas.datacontract.org/2004/07/Jallavik.FileSync.Common")]
        void CloseSession();
    }
}
