/*
 * Declares a WCF service contract for adding, updating and removing metadata types and folder
 * metadata, each answering with a bool, plus a one-way-style schedule refresh by type name.
 */
namespace Jallavik.WindowsServices.Core
{
    using System.ServiceModel;
    using Jallavik.Sync.SyncServices;
    using Microsoft.Practices.Unity;

    [ServiceContract]
    public interface ICmsHelperService
    {
        /// <summary>
        /// Init has no OperationContract attribute, so WCF does not expose it; only local callers
        /// can hand in the Unity container.
        /// </summary>
        void Init(IUnityContainer container);

        [OperationContract]
        bool AddMetadataType(cmsMetadataServerData serverData);

        [OperationContract]
        bool UpdateMetadataType(cmsUpdateMetaDataServerData serverData);

        [OperationContract]
        bool RemoveMetadataType(cmsRemoveMetaDataServerData serverData);

        [OperationContract]
        bool UpdateMetaDataForFolder(cmsFolderMetaData serverData);

        [OperationContract]
        void RefreshSchedule(string scheduleType);
    }
}
