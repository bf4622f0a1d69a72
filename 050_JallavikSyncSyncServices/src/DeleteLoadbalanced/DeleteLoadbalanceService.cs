/*
 * When the LoadBalanced app setting is 1, a delete action handled on this server is copied into
 * the work queue of every other server listed in the database, so each peer performs the same
 * delete. Each copy is queued through the add_worktobedone procedure with status performAction and
 * priority 0. The content id, language, asset, type and folder come from the incoming key.
 */
using Jallavik.ASM.AssetConfig;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.Unity;
using System;
using System.Configuration;
using System.Data;
using System.Data.Common;

namespace Jallavik.Sync.SyncServices.DeleteLoadbalanced
{
    public class DeleteLoadbalanceService : ActionService
    {
        public DeleteLoadbalanceService(IUnityContainer container) : base(container)
        { }

        #region IActionService Members
        public override void DoDeleteWork(ServiceSpecificConfigData serviceConfig, ContentActionKey serviceData)
        {
            try
            {
                // insert work to be done
                Database dataBase = new DatabaseProviderFactory().Create(serviceConfig.Database);
                // The database handle and the server list are both obtained before the setting is
                // checked. An error from either is rethrown even when load balancing is off.
                string[] serverIDs = (new ServerData()).GetAllServerIDs(serviceConfig.Database);
                DbCommand addCmd = null;
                int val = 0;
                // A missing or non-numeric setting makes TryParse return false, and any other
                // number fails the val == 1 test. In both cases nothing is queued.
                if ((Int32.TryParse(ConfigurationManager.AppSettings["LoadBalanced"], out val)) && (val == 1))
                {
                    foreach (string server in serverIDs)
                    {
                        // The current server is skipped. For example, with servers A, B and C and
                        // a ServerID of B, rows are added for A and C only.
                        if (!server.Equals(serviceConfig.ServerID))
                        {
                            try
                            {
                                // A fresh command is built for each server so that parameters from
                                // the previous pass are not added twice under the same names. Only
                                // inServer_id differs between the queued rows.
                                addCmd = dataBase.GetStoredProcCommand("add_worktobedone");
                                dataBase.AddInParameter(addCmd, "inContent_id", DbType.Int64, serviceData.ContentID);
                                dataBase.AddInParameter(addCmd, "inContent_language", DbType.Int32, serviceData.ContentLanguage);
                                dataBase.AddInParameter(addCmd, "inAction_to_perform", DbType.Int32, ActionToPerform.Delete);
                                dataBase.AddInParameter(addCmd, "inAction_status", DbType.String, "performAction");
                                dataBase.AddInParameter(addCmd, "inAction_priority", DbType.Int32, 0);
                                dataBase.AddInParameter(addCmd, "inServer_id", DbType.String, server);
                                dataBase.AddInParameter(addCmd, "inAsset_id", DbType.String, serviceData.AssetID);
                                dataBase.AddInParameter(addCmd, "inContent_type", DbType.Int32, serviceData.ContentType);
                                dataBase.AddInParameter(addCmd, "inFolder_id", DbType.Int64, serviceData.FolderId);

                                dataBase.ExecuteNonQuery(addCmd);
                            }
                            catch
                            {
                                throw;
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
        }
        #endregion
    }
}
