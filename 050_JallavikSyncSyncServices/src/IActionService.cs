/*
 * Declares the contracts shared by the sync services. IActionService covers per-content actions:
 * queuing, success and failure marking, file and folder moves, and the work and delete entry
 * points, each overloaded for ContentKey and ContentActionKey. Two small interfaces expose a
 * service's configuration and start or stop a service.
 */
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Jallavik.Sync.SyncServices.MSIndexService;
using System.Collections.Generic;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Groups the values UpdateAction receives for one action row: the database name, action id,
    /// message and the failed value.
    /// </summary>
    public struct ActionResultData
    {
        public string database;
        public int actionID;
        public string message;
        public int failed;


    };
    public interface IActionService
    {
        void AddAction(ContentActionKey actionKey);
        void MarkAsFailure(string database, int actionID, string message);
        void MarkAsSuccess(string database, int actionID);
        void MoveFile(string fileName, string destFilePath);
        void MoveFiles(List<string> filePathList, bool isPublicToPrivate);
        void MoveFoldersIgnoreBreakIn(Dictionary<long, string> folderPathDic, List<ContentPrivateKey> conFolList, SearchParam searchParam);
        void MoveSpecificFolders(SearchParam searchParam, ServiceSpecificConfigData serviceConfig, ContentActionKey serviceData);


        void UpdateAction(ActionResultData actionResult);
        void DoWork(ServiceSpecificConfigData confData, ContentKey actionKey);
        void DoWork(ServiceSpecificConfigData confData, ContentActionKey actionKey);


        void DoDeleteWork(ServiceSpecificConfigData confData, ContentActionKey actionKey);
        void DoDeleteWork(ServiceSpecificConfigData confData, ContentKey actionKey);

    }
    public interface IJallavikService
    {
        JallavikServiceData GetConfiguration();
    }
    public interface IJallavikServiceManager
    {
        void StartService();
        void StopService();
    }
}
