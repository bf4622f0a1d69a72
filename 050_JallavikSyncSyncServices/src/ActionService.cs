namespace Jallavik.Sync.SyncServices
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.IO;
    using Jallavik.FileSync.Common;
    using Jallavik.FileSync.Common.DataConfiguration;
    using Jallavik.Sync.SyncServices.MSIndexService;
    using Microsoft.Practices.EnterpriseLibrary.Data;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// Base of the services that carry out the actions queued for this server in a site's
    /// database (add_worktobedone / get_worktobedone): publishing, forum notifications, PDF files,
    /// removals, moves between the public and the private asset folders. A derived service
    /// overrides the DoWork or DoDeleteWork it handles; the others do nothing. The result of an
    /// action goes back to its row through update_worktobedone.
    /// </summary>
    public abstract class ActionService : MarshalByRefObject, IActionService
    {
        /// <summary>What a service manager's timer runs for each site database (its ServiceSpecificConfigData).</summary>
        public delegate void RunProcess(object stateInfo);

        protected IUnityContainer _ewsContainer;
        protected static ISiteDBCommonData _siteDbCommonData;

        protected ActionService(IUnityContainer ewsContainer)
        {
            _ewsContainer = ewsContainer;
            if (_siteDbCommonData == null)
            {
                _siteDbCommonData = SiteDBCommonData.GetInstance();
            }
        }

        /// <summary>Queues the action for the server the key names.</summary>
        public virtual void AddAction(ContentActionKey actionKey)
        {
            Database dataBase = new DatabaseProviderFactory().Create(actionKey.Database);
            using (DbCommand addCmd = dataBase.GetStoredProcCommand("add_worktobedone"))
            {
                dataBase.AddInParameter(addCmd, "inContent_id", DbType.Int64, actionKey.ContentID);
                dataBase.AddInParameter(addCmd, "inContent_language", DbType.Int32, actionKey.ContentLanguage);
                dataBase.AddInParameter(addCmd, "inAction_to_perform", DbType.Int32, actionKey.PerformAction);
                dataBase.AddInParameter(addCmd, "inAction_status", DbType.String, string.IsNullOrEmpty(actionKey.ActionStatus) ? "performAction" : actionKey.ActionStatus);
                dataBase.AddInParameter(addCmd, "inAction_priority", DbType.Int32, actionKey.ActionPriority);
                dataBase.AddInParameter(addCmd, "inServer_id", DbType.String, actionKey.ServerID);
                dataBase.AddInParameter(addCmd, "inAsset_id", DbType.String, actionKey.AssetID);
                dataBase.AddInParameter(addCmd, "inContent_type", DbType.Int32, actionKey.ContentType);
                dataBase.AddInParameter(addCmd, "inFolder_id", DbType.Int64, actionKey.FolderId);
                dataBase.ExecuteNonQuery(addCmd);
            }
        }

        public virtual void MarkAsFailure(string database, int actionID, string message)
        {
            UpdateAction(new ActionResultData { database = database, actionID = actionID, failed = 1, message = message ?? "" });
        }

        public virtual void MarkAsSuccess(string database, int actionID)
        {
            UpdateAction(new ActionResultData { database = database, actionID = actionID, failed = 0, message = "" });
        }

        /// <summary>Writes the result of an action to its row.</summary>
        public virtual void UpdateAction(ActionResultData actionResult)
        {
            Database db = new DatabaseProviderFactory().Create(actionResult.database);
            using (DbCommand updcmd = db.GetStoredProcCommand("update_worktobedone"))
            {
                db.AddInParameter(updcmd, "inAction_id", DbType.Int32, actionResult.actionID);
                db.AddInParameter(updcmd, "inFailed_message", DbType.String, actionResult.message ?? "");
                db.AddInParameter(updcmd, "inFailed", DbType.Int32, actionResult.failed);
                db.ExecuteNonQuery(updcmd);
            }
        }

        /// <summary>Moves a file, replacing one already at the destination and making its folder.</summary>
        public virtual void MoveFile(string fileName, string destFilePath)
        {
            if (!File.Exists(fileName))
            {
                return;
            }
            string destFolder = Path.GetDirectoryName(destFilePath);
            if (!string.IsNullOrEmpty(destFolder) && !Directory.Exists(destFolder))
            {
                Directory.CreateDirectory(destFolder);
            }
            if (File.Exists(destFilePath))
            {
                File.Delete(destFilePath);
            }
            File.Move(fileName, destFilePath);
        }

        /// <summary>
        /// Moves each file from a site's public asset folder to its private one (or back): the
        /// file keeps its path below the asset folder it is in.
        /// </summary>
        public virtual void MoveFiles(List<string> filePathList, bool isPublicToPrivate)
        {
            foreach (string filePath in filePathList)
            {
                foreach (SiteDbSettings settings in _siteDbCommonData.SiteDbConfigList)
                {
                    string from = isPublicToPrivate ? settings.AssetLocation : settings.PrivateAssetLocation;
                    string to = isPublicToPrivate ? settings.PrivateAssetLocation : settings.AssetLocation;
                    if (string.IsNullOrEmpty(from) || string.IsNullOrEmpty(to)
                        || !filePath.StartsWith(from, StringComparison.OrdinalIgnoreCase))
                    {
                        continue;
                    }
                    MoveFile(filePath, Path.Combine(to, filePath.Substring(from.Length).TrimStart('\\', '/')));
                    break;
                }
            }
        }

        /// <summary>
        /// Moves the files of each folder (key: folder id) for a change of the folders' security,
        /// leaving the files of the contents that break the folder's inheritance (conFolList),
        /// which are published as [content id]_[language].
        /// </summary>
        public virtual void MoveFoldersIgnoreBreakIn(Dictionary<long, string> folderPathDic, List<ContentPrivateKey> conFolList, SearchParam searchParam)
        {
            bool isPublicToPrivate = searchParam.SearchType == SearchPublicPrivateType.PublicToPrivateFolder
                || searchParam.SearchType == SearchPublicPrivateType.PublicToPrivateContent;
            foreach (long folderId in folderPathDic.Keys)
            {
                searchParam.FolderId = folderId;
                List<string> paths = new IndexProvider(searchParam).GetFilePaths();
                paths.RemoveAll(path => conFolList != null && conFolList.Exists(key =>
                    Path.GetFileName(path).StartsWith(key.ContentID + "_" + key.ContentLanguage, StringComparison.OrdinalIgnoreCase)));
                MoveFiles(paths, isPublicToPrivate);
            }
        }

        /// <summary>Moves the indexed files of the folder that searchParam names, and records the result of the action.</summary>
        public virtual void MoveSpecificFolders(SearchParam searchParam, ServiceSpecificConfigData serviceConfig, ContentActionKey serviceData)
        {
            SiteDbSettings settings = _siteDbCommonData.SiteDbConfigList.Find(serviceConfig.Database);
            if (settings != null)
            {
                searchParam.Catalog = settings.PublishCatalog;
            }
            ActionResultData data = new ActionResultData { database = serviceConfig.Database, actionID = serviceData.ActionID, message = "" };
            try
            {
                MoveFiles(new IndexProvider(searchParam).GetFilePaths(),
                    searchParam.SearchType == SearchPublicPrivateType.PublicToPrivateFolder);
                UpdateAction(data);
            }
            catch (IOException e)
            {
                data.failed = 1;
                data.message = e.Message;
                UpdateAction(data);
                throw;
            }
        }

        /// <summary>The text of a (possibly long) column; empty when it is null.</summary>
        protected static string ReadBlob(IDataReader dataReader, int index)
        {
            if (dataReader.IsDBNull(index))
            {
                return "";
            }
            object value = dataReader.GetValue(index);
            byte[] bytes = value as byte[];
            return bytes != null ? System.Text.Encoding.UTF8.GetString(bytes) : Convert.ToString(value);
        }

        public virtual void DoWork(ServiceSpecificConfigData confData, ContentKey actionKey)
        {
        }

        public virtual void DoWork(ServiceSpecificConfigData confData, ContentActionKey actionKey)
        {
        }

        public virtual void DoDeleteWork(ServiceSpecificConfigData confData, ContentActionKey actionKey)
        {
        }

        public virtual void DoDeleteWork(ServiceSpecificConfigData confData, ContentKey actionKey)
        {
        }
    }
}
