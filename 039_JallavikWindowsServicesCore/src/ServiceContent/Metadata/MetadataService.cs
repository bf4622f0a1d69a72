/*
 * Assigns metadata types to a CMS folder in one client's database. A caller hands a folder record
 * to the object-typed entry point, which looks up that client's database name through a lookup
 * object shared by all instances. The typed overload then makes one stored procedure call per
 * metadata type id. Added and updated ids go through the same procedure, added ones first.
 */
using System;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;

using Jallavik.Sync.SyncServices;
using Jallavik.Sync.Framework;
using Jallavik.FileSync.Common;

namespace Jallavik.WindowsServices.Core.ServiceContent.Metadata
{
    using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.PolicyInjection;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.InterceptionExtension;

    [Tag("Logger"), ExceptionCallHandlerAttribute("Log Policy")]
    public class MetadataService : MarshalByRefObject, IMetadataService
    {
        /// <summary>
        /// Static, so every instance shares it; the constructor fills it only while it is still
        /// null.
        /// </summary>
        public static ISiteDBCommonData _siteDbCommonData = null;
        public static IUnityContainer _ewsContainer = null;
        /// <summary>
        /// Each new instance replaces the shared container with its own argument.
        /// </summary>
        public MetadataService(IUnityContainer ewsContainer)
        {
            _ewsContainer = ewsContainer;
            if (_siteDbCommonData == null)
            {
                _siteDbCommonData = SiteDBCommonData.GetInstance();
            }
        }

        /// <summary>
        /// The object parameter matches the WaitCallback shape. State that is not a
        /// cmsFolderMetaData fails the cast, and a null state fails when ClientID is read.
        /// </summary>
        public void UpdateMetaDataForFolder(object stateInfo)
        {
            try
            {
                cmsFolderMetaData idxData = (cmsFolderMetaData)stateInfo;

                string database = _siteDbCommonData.GetDatabaseInfo(idxData.ClientID);

                // A client with no database name is skipped without an error.
                if (database != null)
                {
                    UpdateMetaDataForFolder(database, idxData);
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Each id is a separate call with no shared transaction, so a failure stops the loop after
        /// earlier assignments have already been applied. Null lists are skipped, and a duplicate
        /// id is assigned twice.
        /// </summary>
        internal void UpdateMetaDataForFolder(String database, cmsFolderMetaData idxData)
        {
            if (idxData.AddedMetaIds != null)
            {
                foreach (long typeId in idxData.AddedMetaIds)
                {
                    try
                    {
                        DatabaseProviderFactory factory = new DatabaseProviderFactory();
                        Database db = factory.Create(database);

                        DbCommand dbCommand = db.GetStoredProcCommand("cms_asgnmetadata");
                        db.AddInParameter(dbCommand, "metadata_type_id", System.Data.DbType.Int64, typeId);
                        db.AddInParameter(dbCommand, "infolder_id", System.Data.DbType.Int64, idxData.FolderId);
                        db.AddInParameter(dbCommand, "inlanguage", System.Data.DbType.Int32, idxData.LanguageId);
                        // CommandTimeout is in seconds, so 500000 allows about 5.8 days.
                        dbCommand.CommandTimeout = 500000;
                        db.ExecuteNonQuery(dbCommand);
                    }
                    catch
                    {
                        throw;
                    }
                }
            }

            if (idxData.UpdatedMetaIds != null)
            {
                foreach (long typeId in idxData.UpdatedMetaIds)
                {
                    try
                    {
                        DatabaseProviderFactory factory = new DatabaseProviderFactory();
                        Database db = factory.Create(database);

                        DbCommand dbCommand = db.GetStoredProcCommand("cms_asgnmetadata");
                        db.AddInParameter(dbCommand, "metadata_type_id", System.Data.DbType.Int64, typeId);
                        db.AddInParameter(dbCommand, "infolder_id", System.Data.DbType.Int64, idxData.FolderId);
                        db.AddInParameter(dbCommand, "inlanguage", System.Data.DbType.Int32, idxData.LanguageId);
                        dbCommand.CommandTimeout = 500000;
                        db.ExecuteNonQuery(dbCommand);
                    }
                    catch
                    {
                        throw;
                    }
                }
            }
        }
    }
}
