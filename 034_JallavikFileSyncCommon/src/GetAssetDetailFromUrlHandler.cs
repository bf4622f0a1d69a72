/*
 * Fetches an asset's id, version, content id and folder path by running the
 * sync_GetAssetDetailFromUrl stored procedure for an asset language and a file name without
 * extension. The base handler runs the query, and this class supplies the validation, the two
 * input parameters, the column mapping, the parser and the perf-counter hooks. Unlike the cached
 * handlers in this document, Execute calls InternalExecute directly, so every call queries the
 * database.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using Jallavik.WindowsServices.Common;

    public class GetAssetDetailFromUrlHandler : QueryStoredProcHandler<GetAssetDetailFromUrlResult, GetAssetDetailFromUrlParameter, GetAssetDetailFromUrlEntity, DBValueParser>
    {
        #region Fields

        /// <summary>
        /// Result-set column names read by ParseRecordSetToEntity; they must match what the stored
        /// procedure returns.
        /// </summary>
        private const string AssetIdColumnName = "asset_id";

        private const string AssetVersionColumnName = "asset_version";

        private const string ContentIdColumnName = "content_id";

        private const string FolderPathColumnName = "folder_path";
        
        #endregion

        #region Fields

        protected override ValidationResult ValidateParameter(GetAssetDetailFromUrlParameter parameter)
        {
            // Base validation runs first, and a failure there is returned without running the
            // checks below.
            ValidationResult vr = base.ValidateParameter(parameter);

            if (vr == ValidationResult.Fail)
            {
                return vr;
            }

            if (parameter == null)
            {
                DebugWriter.WriteLine("parameter cannot be NULL");
                return ValidationResult.Fail;
            }

            //Check for valid non-blank strings.
            if (string.IsNullOrEmpty(parameter.AssetLanguage))
            {
                DebugWriter.WriteLine("AssetLanguage cannot be NULL or BLANK");
                return ValidationResult.Fail;
            }

            //Check for valid non-blank strings.
            if (string.IsNullOrEmpty(parameter.FileNameWithoutExtension))
            {
                DebugWriter.WriteLine("FileNameWithoutExtension cannot be NULL or BLANK.");
                return ValidationResult.Fail;
            }
            
            return ValidationResult.Pass;
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        /// <summary>
        /// Only increments the total database-read counter; when it runs is up to the base handler.
        /// </summary>
        protected override void HandleFinallyClauseInExecution()
        {
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
        }

        /// <summary>
        /// Maps one record onto the entity: content_id is read as a long, while asset_id,
        /// asset_version and folder_path are read as strings.
        /// </summary>
        protected override void ParseRecordSetToEntity(ref GetAssetDetailFromUrlEntity entity, DBValueParser parser)
        {
            entity.AssetId = parser.ParseStringValue(AssetIdColumnName);
            entity.ContentId = parser.ParseLongValue(ContentIdColumnName);
            entity.AssetVersion = parser.ParseStringValue(AssetVersionColumnName);
            entity.FolderPath = parser.ParseStringValue(FolderPathColumnName);

        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            return new DBValueParser(reader);
        }

        protected override List<StoredProcParam> GetStoredProcParameters(GetAssetDetailFromUrlParameter parameter)
        {
            // Appends to the base class's parameter list; both inputs are sent as strings.
            List<StoredProcParam> spParams = base.GetStoredProcParameters(parameter);

            //Add the other parameters required for the stored procedure.
            StoredProcParam spParam = new StoredProcParam();
            spParam.DatabaseType = DbType.String;
            spParam.Direction = ParameterDirection.Input;
            spParam.Name = "@asset_language";
            spParam.Value = parameter.AssetLanguage;
            spParams.Add(spParam);

            spParam = new StoredProcParam();
            spParam.DatabaseType = DbType.String;
            spParam.Direction = ParameterDirection.Input;
            spParam.Name = "@storage";
            // The file name without extension is what the procedure receives as @storage.
            spParam.Value = parameter.FileNameWithoutExtension;
            spParams.Add(spParam);
            return spParams;
        }

        /// <summary>
        /// Execute the GetAssetDetailFromUrl stored procedure.
        /// </summary>
        public override GetAssetDetailFromUrlResult Execute(GetAssetDetailFromUrlParameter parameter)
        {
            // No caching here: each call reaches the database through InternalExecute.
            GetAssetDetailFromUrlResult result = InternalExecute(parameter);
            return result;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Name of the stored procedure the base handler runs.
        /// </summary>
        protected override string StoredProcedureName
        {
            get
            {
                return "sync_GetAssetDetailFromUrl";
            }
        }

        #endregion

    }
}
