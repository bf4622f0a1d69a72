/*
 * Looks up a content item's relative URL, privacy flag and asset id and version through
 * sync_GetContentRelUrl, using the content id plus a parent content id and parent language.
 * Execute hands each call straight to the base InternalExecute with no caching, so every call
 * reaches the database. The protected overrides give the base handler its checks, inputs, reader
 * wrapper and column mapping, and the counter overrides record exceptions and database reads.
 */
using System.Collections.Generic;
using System.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Service Stored Procedure Handler to retrieve Content RelUrl from DB.
    /// Uses Stored Procedure = sync_GetContentRelUrl.
    /// </summary>
    public class GetContentRelUrlHandler : QueryStoredProcHandler<GetContentRelUrlResult, GetContentRelUrlParameter, GetContentRelUrlEntity, DBValueParser>
    {
        /* STORED PROCEDURE OUTPUT COLUMNS */
        private const string RelativeUrlPathColumnName = "content_rel_url";
        /// <summary>
        /// Like content_rel_url above, these must match the procedure's output columns, since
        /// ParseRecordSetToEntity looks values up by these names.
        /// </summary>
        private const string IsPrivateColumnName = "private_content";
        private const string AssetIdColumnName = "asset_id";
        private const string AssetVersionColumnName = "asset_version";

        /// <summary>
        /// Only a missing or zero value fails each check, so negative ids and languages pass
        /// through to the procedure; checks run after base validation and stop at the first
        /// failure, writing one debug message.
        /// </summary>
        protected override ValidationResult ValidateParameter(GetContentRelUrlParameter parameter)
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

            //Make Sure Parent ContentId Is Valid
            if (!parameter.ParentContentId.HasValue || parameter.ParentContentId.Value == 0)
            {
                DebugWriter.WriteLine("ParentContentId cannot be NULL or Zero");
                return ValidationResult.Fail;
            }

            //Make Sure Parent Language Id Is Valid
            if (!parameter.ParentContentLanguageId.HasValue || parameter.ParentContentLanguageId.Value == 0)
            {
                DebugWriter.WriteLine("ParentContentLanguageId cannot be NULL or Zero.");
                return ValidationResult.Fail;
            }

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
        /// Copies one record into the entity in place; private_content is read as a bool, while
        /// asset id and version are kept as strings.
        /// </summary>
        protected override void ParseRecordSetToEntity(ref GetContentRelUrlEntity entity, DBValueParser parser)
        {
            entity.RelativeUrl = parser.ParseStringValue(RelativeUrlPathColumnName);
            entity.IsPrivate = parser.ParseBoolValue(IsPrivateColumnName);
            entity.AssetId = parser.ParseStringValue(AssetIdColumnName);
            entity.AssetVersion = parser.ParseStringValue(AssetVersionColumnName);
        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            return new DBValueParser(reader);
        }

        protected override List<StoredProcParam> GetStoredProcParameters(GetContentRelUrlParameter parameter)
        {
            var parameters = base.GetStoredProcParameters(parameter);

            var contentIdParam = new StoredProcParam();
            contentIdParam.DatabaseType = DbType.Int64;
            contentIdParam.Direction = ParameterDirection.Input;
            contentIdParam.Name = "@ContentId";
            contentIdParam.Value = parameter.ContentIdFilter;
            parameters.Add(contentIdParam);

            var parentContentIdParam = new StoredProcParam();
            parentContentIdParam.DatabaseType = DbType.Int64;
            parentContentIdParam.Direction = ParameterDirection.Input;
            parentContentIdParam.Name = "@Parent_ContentId";
            parentContentIdParam.Value = parameter.ParentContentId;
            parameters.Add(parentContentIdParam);

            var parentLangIdParam = new StoredProcParam();
            parentLangIdParam.DatabaseType = DbType.Int32;
            parentLangIdParam.Direction = ParameterDirection.Input;
            parentLangIdParam.Name = "@P_LanguageId";
            parentLangIdParam.Value = parameter.ParentContentLanguageId;
            parameters.Add(parentLangIdParam);

            return parameters;
        }

        /// <summary>
        /// Unlike GetContentDetailHandler there is no cache here, so repeated calls with the same
        /// parameters each run the procedure again.
        /// </summary>
        public override GetContentRelUrlResult Execute(GetContentRelUrlParameter parameter)
        {
            return InternalExecute(parameter);
        }

        protected override string StoredProcedureName
        {
            get { return "sync_GetContentRelUrl"; }
        }
    }
}
