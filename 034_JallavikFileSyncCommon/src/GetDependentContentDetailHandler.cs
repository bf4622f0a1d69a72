/*
 * Reads records from sync_GetDependentContentDetail for a given content id, language and parent
 * content id; each record gives content and language ids, asset id and version, an asset flag and
 * a relative folder path. Execute passes every call straight to the base InternalExecute without
 * caching. The protected overrides supply validation, the three procedure inputs, the reader
 * wrapper and the column mapping, while the counter overrides count exceptions and database reads.
 */
using System.Collections.Generic;
using System.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Service Stored Procedure Handler to Get Dependent Content Detail.
    /// Uses Stored Procedure = sync_GetDependentContentDetail.
    /// </summary>
    public class GetDependentContentDetailHandler : QueryStoredProcHandler<GetDependentContentDetailResult, GetDependentContentDetailParameter, GetDependentContentDetailEntity, DBValueParser>
    {
        /* STORED PROCEDURE OUTPUT COLUMNS */
        private const string ContentIdColumnName = "content_id";
        /// <summary>
        /// These, with content_id above, must equal the procedure's output column names;
        /// content_language feeds LanguageId and rel_folder_path feeds PhysicalRelativeFolderPath.
        /// </summary>
        private const string AssetIdColumnName = "asset_id";
        private const string AssetVersionColumnName = "asset_version";
        private const string ContentLanguageColumnName = "content_language";
        private const string RelativeFolderPathColumnName = "rel_folder_path";
        private const string IsAssetColumnName = "is_asset";

        /// <summary>
        /// After base validation, checks content id, then language, then parent id, returning at
        /// the first failure; only missing or zero values fail, so negative numbers reach the
        /// procedure.
        /// </summary>
        protected override ValidationResult ValidateParameter(GetDependentContentDetailParameter parameter)
        {
            //Get Base Class Validation Status
            ValidationResult baseValidationResult = base.ValidateParameter(parameter);
            if (baseValidationResult == ValidationResult.Fail)
            {
                return baseValidationResult;
            }

            if (parameter == null)
            {
                DebugWriter.WriteLine("parameter cannot be NULL");
                return ValidationResult.Fail;
            }

            //Make Sure ContentId Is Valid
            if (!parameter.ContentIdFilter.HasValue || parameter.ContentIdFilter.Value == 0)
            {
                DebugWriter.WriteLine("ContentIdFilter cannot be NULL or Zero");
                return ValidationResult.Fail;
            }

            //Make Sure Content Language Id Is Valid
            if (!parameter.ContentLanguageId.HasValue || parameter.ContentLanguageId.Value == 0)
            {
                DebugWriter.WriteLine("ContentLanguageId cannot be NULL or Zero.");
                return ValidationResult.Fail;
            }

            //Make Sure ParentContentId Is Valid
            if (!parameter.ParentContentId.HasValue || parameter.ParentContentId.Value == 0)
            {
                DebugWriter.WriteLine("ParentContentId cannot be NULL or Zero");
                return ValidationResult.Fail;
            }

            //Everything is Fine.
            return ValidationResult.Pass;
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        protected override void HandleFinallyClauseInExecution()
        {
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
        }

        /// <summary>
        /// Fills the passed entity in place from the current record; is_asset becomes a bool,
        /// content_id a long and content_language an int.
        /// </summary>
        protected override void ParseRecordSetToEntity(ref GetDependentContentDetailEntity entity, DBValueParser parser)
        {
            entity.AssetId = parser.ParseStringValue(AssetIdColumnName);
            entity.AssetVersion = parser.ParseStringValue(AssetVersionColumnName);
            entity.ContentId = parser.ParseLongValue(ContentIdColumnName);
            entity.IsAsset = parser.ParseBoolValue(IsAssetColumnName);
            entity.LanguageId = parser.ParseIntValue(ContentLanguageColumnName);
            entity.PhysicalRelativeFolderPath = parser.ParseStringValue(RelativeFolderPathColumnName);
        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            return new DBValueParser(reader);
        }

        /// <summary>
        /// Adds inputs to the base list in the order content id, language, parent id, typed Int64,
        /// Int32 and Int64, under the procedure's parameter names; the values are the nullable
        /// properties as given.
        /// </summary>
        protected override List<StoredProcParam> GetStoredProcParameters(GetDependentContentDetailParameter parameter)
        {
            var parameters = base.GetStoredProcParameters(parameter);
            var contentIdParam = new StoredProcParam();
            contentIdParam.DatabaseType = DbType.Int64;
            contentIdParam.Direction = ParameterDirection.Input;
            contentIdParam.Name = "@ContentId";
            contentIdParam.Value = parameter.ContentIdFilter;
            parameters.Add(contentIdParam);

            var langIdParam = new StoredProcParam();
            langIdParam.DatabaseType = DbType.Int32;
            langIdParam.Direction = ParameterDirection.Input;
            langIdParam.Name = "@Content_LanguageId";
            langIdParam.Value = parameter.ContentLanguageId;
            parameters.Add(langIdParam);

            var parentContentIdParam = new StoredProcParam();
            parentContentIdParam.DatabaseType = DbType.Int64;
            parentContentIdParam.Direction = ParameterDirection.Input;
            parentContentIdParam.Name = "@Parent_ContentId";
            parentContentIdParam.Value = parameter.ParentContentId;
            parameters.Add(parentContentIdParam);

            return parameters;
        }

        /// <summary>
        /// No cache here: each call runs the procedure again.
        /// </summary>
        public override GetDependentContentDetailResult Execute(GetDependentContentDetailParameter parameter)
        {
            return InternalExecute(parameter);
        }

        protected override string StoredProcedureName
        {
            get { return "sync_GetDependentContentDetail"; }
        }
    }
}
