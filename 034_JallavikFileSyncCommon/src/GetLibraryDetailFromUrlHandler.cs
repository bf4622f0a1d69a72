/*
 * Finds the content id of a library item from its language and file URL through
 * sync_GetLibraryDetailFromUrl. Execute runs the base InternalExecute directly with no cache, and
 * the overrides supply validation, the two string inputs, the reader wrapper and the single-column
 * mapping; the counter overrides count exceptions and database reads.
 */
using System.Collections.Generic;
using System.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Service Stored Procedure Handler to Get Library DetailFromUrl.
    /// Uses Stored Procedure = sync_GetLibraryDetailFromUrl.
    /// </summary>
    public class GetLibraryDetailFromUrlHandler : QueryStoredProcHandler<GetLibraryDetailFromUrlResult, GetLibraryDetailFromUrlParameter, GetLibraryDetailFromUrlEntity, DBValueParser>
    {
        /* STORED PROCEDURE OUTPUT COLUMNS */
        private const string ContentIdColumnName = "content_id";

        /// <summary>
        /// After base validation and the null check, the language must be present and at least 1,
        /// and the URL fails only when null or empty, so a string of spaces passes.
        /// </summary>
        protected override ValidationResult ValidateParameter(GetLibraryDetailFromUrlParameter parameter)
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

            //Make Sure Language Is Valid
            if (!parameter.LibraryItemLanguage.HasValue || parameter.LibraryItemLanguage.Value < 1)
            {
                DebugWriter.WriteLine("AssetLanguage cannot be NULL or less than 1");
                return ValidationResult.Fail;
            }

            //Make Sure File Url Is Valid
            if (string.IsNullOrEmpty(parameter.LibraryFileUrl))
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

        protected override void HandleFinallyClauseInExecution()
        {
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
        }

        /// <summary>
        /// Only content_id is read, into the entity passed by reference, which is filled in place.
        /// </summary>
        protected override void ParseRecordSetToEntity(ref GetLibraryDetailFromUrlEntity entity, DBValueParser parser)
        {
            entity.ContentId = parser.ParseLongValue(ContentIdColumnName);
        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            return new DBValueParser(reader);
        }

        protected override List<StoredProcParam> GetStoredProcParameters(GetLibraryDetailFromUrlParameter parameter)
        {
            var parameters = base.GetStoredProcParameters(parameter);
            var contentIdParam = new StoredProcParam();
            contentIdParam.DatabaseType = DbType.String;
            contentIdParam.Direction = ParameterDirection.Input;
            contentIdParam.Name = "@content_language";
            contentIdParam.Value = parameter.LibraryItemLanguage;
            parameters.Add(contentIdParam);

            var langIdParam = new StoredProcParam();
            langIdParam.DatabaseType = DbType.String;
            langIdParam.Direction = ParameterDirection.Input;
            langIdParam.Name = "@filename";
            langIdParam.Value = parameter.LibraryFileUrl;
            parameters.Add(langIdParam);

            return parameters;
        }

        /// <summary>
        /// Every call reaches the database; nothing is cached.
        /// </summary>
        public override GetLibraryDetailFromUrlResult Execute(GetLibraryDetailFromUrlParameter parameter)
        {
            return InternalExecute(parameter);
        }

        protected override string StoredProcedureName
        {
            get { return "sync_GetLibraryDetailFromUrl"; }
        }
    }
}
