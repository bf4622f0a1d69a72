/*
 * Wraps four stored procedures. Three are query handlers that each name their procedure in the
 * base constructor, append their own inputs to the base parameter list and map every record to a
 * freshly created entity. The fourth is a non-query handler that inserts or updates a package
 * entity's sync status. It pairs an input status id with an output id parameter, and after
 * execution reads the output back into a one-item result, falling back to the id it was given.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Runtime.Serialization;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary>A package's definition (sync_GetPackage, by the package's id).</summary>
    public class GetPackageHandler : SyncScopeQueryHandler<GetPackageResult, GetPackageParameter, PackageEntity>
    {
        public GetPackageHandler() : base("sync_GetPackage") { }

        protected override List<StoredProcParam> GetStoredProcParameters(GetPackageParameter parameter)
        {
            List<StoredProcParam> listOfParams = base.GetStoredProcParameters(parameter);
            // The package is looked up by its Guid id only.
            listOfParams.Add(new StoredProcParam { DatabaseType = DbType.Guid, Direction = ParameterDirection.Input, Name = "@p_PackageId", Value = parameter.PackageId });
            return listOfParams;
        }

        protected override void ParseRecordSetToEntity(ref PackageEntity entity, DBValueParser parser)
        {
            // The ref entity is replaced with a new instance, not filled in, so each record yields
            // its own object.
            entity = new PackageEntity();
            string detail = parser.ParseStringValue("CmsPackageDetail");
            // A null or empty detail column becomes a null document, since XDocument.Parse throws
            // on empty input. Text that is present but is not well-formed XML still throws out of
            // this method.
            entity.CmsPackageDetail = string.IsNullOrEmpty(detail) ? null : System.Xml.Linq.XDocument.Parse(detail);
        }
    }

    /// <summary>The parent folders of a folder (sync_GetParentFolders).</summary>
    public class GetParentFoldersHandler : SyncScopeQueryHandler<GetParentFoldersResult, GetParentFoldersParameter, GetParentFoldersEntity>
    {
        public GetParentFoldersHandler() : base("sync_GetParentFolders") { }

        protected override List<StoredProcParam> GetStoredProcParameters(GetParentFoldersParameter parameter)
        {
            List<StoredProcParam> listOfParams = base.GetStoredProcParameters(parameter);
            // The folder id is passed as Int64; a null FolderId is handed on as null.
            listOfParams.Add(new StoredProcParam { DatabaseType = DbType.Int64, Direction = ParameterDirection.Input, Name = "@p_FolderId", Value = parameter.FolderId });
            return listOfParams;
        }

        protected override void ParseRecordSetToEntity(ref GetParentFoldersEntity entity, DBValueParser parser)
        {
            entity = new GetParentFoldersEntity();
            // Each record carries one ancestor's id in its folder_id column.
            entity.ParentFolderId = parser.ParseLongValue("folder_id");
        }
    }

    /// <summary>
    /// The relative URL of the content an asset file belongs to, under its parent content
    /// (sync_GetContentRelUrlByAssetId); the columns are those of sync_GetContentRelUrl.
    /// </summary>
    public class GetContentRelUrlByAssetIdHandler : SyncScopeQueryHandler<GetContentRelUrlResult, GetContentRelUrlByAssetIdParameter, GetContentRelUrlEntity>
    {
        public GetContentRelUrlByAssetIdHandler() : base("sync_GetContentRelUrlByAssetId") { }

        protected override List<StoredProcParam> GetStoredProcParameters(GetContentRelUrlByAssetIdParameter parameter)
        {
            List<StoredProcParam> listOfParams = base.GetStoredProcParameters(parameter);
            // These parameter names differ in casing and style (@AssetIdFilter, @Parent_ContentId,
            // @P_LanguageId). They must match the procedure's declaration exactly.
            listOfParams.Add(new StoredProcParam { DatabaseType = DbType.String, Direction = ParameterDirection.Input, Name = "@AssetIdFilter", Value = parameter.AssetIdFilter });
            listOfParams.Add(new StoredProcParam { DatabaseType = DbType.Int64, Direction = ParameterDirection.Input, Name = "@Parent_ContentId", Value = parameter.ParentContentId });
            // The language is that of the parent content, passed as Int32.
            listOfParams.Add(new StoredProcParam { DatabaseType = DbType.Int32, Direction = ParameterDirection.Input, Name = "@P_LanguageId", Value = parameter.ParentContentLanguageId });
            return listOfParams;
        }

        protected override void ParseRecordSetToEntity(ref GetContentRelUrlEntity entity, DBValueParser parser)
        {
            entity = new GetContentRelUrlEntity();
            entity.RelativeUrl = parser.ParseStringValue("content_rel_url");
            // private_content is read as a bool flag on the entity.
            entity.IsPrivate = parser.ParseBoolValue("private_content");
            entity.AssetId = parser.ParseStringValue("asset_id");
            // The asset id and its version are read as strings, alongside the URL.
            entity.AssetVersion = parser.ParseStringValue("asset_version");
        }
    }

    /// <summary>The sync status of a package profile's entity to insert or update.</summary>
    [Serializable]
    [DataContract]
    public class InsertOrUpdatePackageEntitySyncStatusParameter
    {
        /// <summary>The status row to update; null inserts a new one.</summary>
        [DataMember]
        public Guid? EntitySyncStatusId { get; set; }

        [DataMember]
        public long? ProfileId { get; set; }

        [DataMember]
        public Packages.EntityType EntityTypeId { get; set; }

        [DataMember]
        public Packages.EntitySyncStatusCode EntitySyncStatus { get; set; }

        [DataMember]
        public DateTime? EntityLastSyncDate { get; set; }
    }

    /// <summary>The status row written.</summary>
    [Serializable]
    [DataContract]
    public class InsertOrUpdatePackageEntitySyncStatusEntity
    {
        [DataMember]
        public Guid? EntitySyncStatusId { get; set; }
    }

    [Serializable]
    [DataContract]
    public class InsertOrUpdatePackageEntitySyncStatusResult : NonQueryResult<InsertOrUpdatePackageEntitySyncStatusEntity>
    {
    }

    /// <summary>
    /// Writes a package entity's sync status (sync_InsertOrUpdatePackageEntitySyncStatus); the
    /// procedure hands back the status row's id.
    /// </summary>
    public class InsertOrUpdatePackageEntitySyncStatusHandler : NonQueryStoredProcHandler<InsertOrUpdatePackageEntitySyncStatusResult, InsertOrUpdatePackageEntitySyncStatusEntity, InsertOrUpdatePackageEntitySyncStatusParameter>
    {
        /// <summary>
        /// Carries the existing status row's id into the procedure.
        /// </summary>
        private const string EntitySyncStatusIdParameter = "@p_EntitySyncStatusId";
        /// <summary>
        /// Receives the id of the row the procedure wrote; ParseExecutionResult reads it by this
        /// same name.
        /// </summary>
        private const string OutputEntitySyncStatusIdParameter = "@p_NewEntitySyncStatusId";

        protected override List<StoredProcParam> GetStoredProcParameters(NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter> parameter)
        {
            List<StoredProcParam> parameters = base.GetStoredProcParameters(parameter);
            InsertOrUpdatePackageEntitySyncStatusParameter entity = parameter.DataSourceEntity;
            parameters.Add(new StoredProcParam { DatabaseType = DbType.Guid, Direction = ParameterDirection.Input, Name = EntitySyncStatusIdParameter, Value = entity.EntitySyncStatusId });
            parameters.Add(new StoredProcParam { DatabaseType = DbType.Int64, Direction = ParameterDirection.Input, Name = "@p_ProfileId", Value = entity.ProfileId });
            // Both enums are sent as their int values, not their names.
            parameters.Add(new StoredProcParam { DatabaseType = DbType.Int32, Direction = ParameterDirection.Input, Name = "@p_EntityTypeId", Value = (int)entity.EntityTypeId });
            parameters.Add(new StoredProcParam { DatabaseType = DbType.Int32, Direction = ParameterDirection.Input, Name = "@p_EntitySyncStatus", Value = (int)entity.EntitySyncStatus });
            parameters.Add(new StoredProcParam { DatabaseType = DbType.DateTime, Direction = ParameterDirection.Input, Name = "@p_EntityLastSyncDate", Value = entity.EntityLastSyncDate });
            // OperationValue comes from the wrapper, not from the entity, and is also sent as an
            // int.
            parameters.Add(new StoredProcParam { DatabaseType = DbType.Int32, Direction = ParameterDirection.Input, Name = "@p_OperationValue", Value = (int)parameter.OperationValue });
            // Size 16 is the byte length of a Guid. No Value is set, because the procedure fills
            // this parameter.
            parameters.Add(new StoredProcParam { DatabaseType = DbType.Guid, Direction = ParameterDirection.Output, Name = OutputEntitySyncStatusIdParameter, Size = 16 });
            return parameters;
        }

        protected override void ParseExecutionResult(Database db, DbCommand command, InsertOrUpdatePackageEntitySyncStatusResult result, NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter> procParameterEntity)
        {
            // The base parsing runs first; any ExecutionResults list it sets is replaced below.
            base.ParseExecutionResult(db, command, result, procParameterEntity);
            // When the procedure leaves the output unset, the value is DBNull and fails the Guid
            // test. The result then repeats the input id: an update of row X gives X, and an
            // insert with a null input gives null.
            object id = db.GetParameterValue(command, OutputEntitySyncStatusIdParameter);
            result.ExecutionResults = new List<InsertOrUpdatePackageEntitySyncStatusEntity>
            {
                new InsertOrUpdatePackageEntitySyncStatusEntity { EntitySyncStatusId = id is Guid ? (Guid?)id : procParameterEntity.DataSourceEntity.EntitySyncStatusId },
            };
        }

        public override InsertOrUpdatePackageEntitySyncStatusResult Execute(NonQueryParameter<InsertOrUpdatePackageEntitySyncStatusParameter> procParameterEntity)
        {
            return InternalExecute(procParameterEntity);
        }

        protected override string StoredProcedureName
        {
            get { return "sync_InsertOrUpdatePackageEntitySyncStatus"; }
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        protected override void IncrementTotalDatabaseWriteOperationsPerfCounter()
        {
            // Recorded as a write operation on the service's counters.
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseWriteOperations();
        }
    }
}
