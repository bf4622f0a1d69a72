namespace Jallavik.WindowsServices.Core.CmsHelperServiceReference {
    using System;
    using Jallavik.Sync.SyncServices;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="CmsHelperServiceReference.ICmsHelperService")]
    public interface ICmsHelperService {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICmsHelperService/AddMetadataType", ReplyAction="http://tempuri.org/ICmsHelperService/AddMetadataTypeResponse")]
        bool AddMetadataType(cmsMetadataServerData serverData);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICmsHelperService/UpdateMetadataType", ReplyAction="http://tempuri.org/ICmsHelperService/UpdateMetadataTypeResponse")]
        bool UpdateMetadataType(cmsUpdateMetaDataServerData serverData);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICmsHelperService/RemoveMetadataType", ReplyAction="http://tempuri.org/ICmsHelperService/RemoveMetadataTypeResponse")]
        bool RemoveMetadataType(cmsRemoveMetaDataServerData serverData);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICmsHelperService/UpdateMetaDataForFolder", ReplyAction="http://tempuri.org/ICmsHelperService/UpdateMetaDataForFolderResponse")]
        bool UpdateMetaDataForFolder(cmsFolderMetaData serverData);
    }
}
