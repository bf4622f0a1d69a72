/*
 * Asks sync_IsFolderSyncable whether a folder can be synced for a profile and sync status, reading
 * one impediment per record and pairing it with a suggested next step. ImpedimentValueParser reads
 * the impediment column, then ParseRecordSetToEntity picks the suggestion from its value. Execute
 * calls the base InternalExecute directly, with no cache, and the counter overrides count
 * exceptions and database reads.
 */
using System.Data;
using System.Collections.Generic;
using Jallavik.FileSync.Common;


namespace Jallavik.FileSync.Common
{
	/// <summary>
	/// Service Stored Procedure Handler to check if a folder can be Synced
	/// Uses Stored Procedure = sync_IsFolderSyncable.
	/// </summary>
	public class IsFolderSyncableHandler : QueryStoredProcHandler<IsFolderSyncableResult, IsFolderSyncableParameter, ContentOrFolderSync.ImpedimentDetail, ImpedimentValueParser>
	{
		/* STORED PROCEDURE OUTPUT COLUMNS */
		private const string ImpedimentColumnName = "impediment";

		/// <summary>
		/// Both ids must be present and at least 1, so 0 or a negative value fails;
		/// EntitySyncStatus is not checked and is sent as given.
		/// </summary>
		protected override ValidationResult ValidateParameter(IsFolderSyncableParameter parameter)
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

			//Make Sure folderId Is Valid
			if (!parameter.FolderId.HasValue || parameter.FolderId.Value < 1)
			{
				DebugWriter.WriteLine("FolderId cannot be NULL or less than 1");
				return ValidationResult.Fail;
			}

			//Make Sure ProfileId Is Valid
			if (!parameter.ProfileId.HasValue || parameter.ProfileId.Value < 1)
			{
				DebugWriter.WriteLine("ProfileId cannot be NULL or less than 1");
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
		/// Replaces the entity passed by reference with a new ImpedimentDetail, so nothing set on
		/// the caller's instance survives. FolderTypeEcomCatalog and
		/// SuccessfulSyncHasNeverBeenRunBefore both map to RunSuccessfulSyncFirst; impediments not
		/// listed in the switch keep the Suggestion a fresh ImpedimentDetail starts with.
		/// </summary>
		protected override void ParseRecordSetToEntity(ref ContentOrFolderSync.ImpedimentDetail entity, ImpedimentValueParser parser)
		{
			entity = new ContentOrFolderSync.ImpedimentDetail();
			entity.Value = parser.ParseImpedimentValue(ImpedimentColumnName);
			switch (entity.Value)
			{
				case ContentOrFolderSync.Impediment.FolderTypeEcomCatalog:
					entity.Suggestion = ContentOrFolderSync.ImpedimentSuggestion.RunSuccessfulSyncFirst;
					break;
				case ContentOrFolderSync.Impediment.SuccessfulSyncHasNeverBeenRunBefore:
					entity.Suggestion = ContentOrFolderSync.ImpedimentSuggestion.RunSuccessfulSyncFirst;
					break;
				// These cases share one suggestion through fall-through, so an impediment added to
				// this group gets the same suggestion.
				case ContentOrFolderSync.Impediment.FolderModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.FolderParentModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.FolderParentPermissionModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.FolderParentApprovalModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.FolderTagsModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.FolderTaxonomyModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.ContentPermissionModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.ContentApprovalModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.ContentTagsModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.ContentTaxonomyModifiedSinceLastFullSync:
				case ContentOrFolderSync.Impediment.ContentIsCalendarEvent:
					entity.Suggestion = ContentOrFolderSync.ImpedimentSuggestion.ContinueOnUserApprovalSyncingMoreRecordsInExpandedScope;
					break;
			}
		}

		protected override ImpedimentValueParser GetRecordParser(IDataReader reader)
		{
			return new ImpedimentValueParser(reader);
		}

		protected override List<StoredProcParam> GetStoredProcParameters(IsFolderSyncableParameter parameter)
		{
			var parameters = base.GetStoredProcParameters(parameter);
			var folderIdParam = new StoredProcParam();
			folderIdParam.DatabaseType = DbType.Int64;
			folderIdParam.Direction = ParameterDirection.Input;
			folderIdParam.Name = "@p_infolderid";
			folderIdParam.Value = parameter.FolderId;
			parameters.Add(folderIdParam);

			var profileIdParam = new StoredProcParam();
			profileIdParam.DatabaseType = DbType.Int64;
			profileIdParam.Direction = ParameterDirection.Input;
			profileIdParam.Name = "@p_scheduleid";
			profileIdParam.Value = parameter.ProfileId;
			parameters.Add(profileIdParam);

			var entitySyncStatusParam = new StoredProcParam();
			entitySyncStatusParam.DatabaseType = DbType.Int32;
			entitySyncStatusParam.Direction = ParameterDirection.Input;
			entitySyncStatusParam.Name = "@p_CmsEntitySyncStatusCd";
			entitySyncStatusParam.Value = (int)parameter.EntitySyncStatus;
			parameters.Add(entitySyncStatusParam);

			return parameters;
		}

		/// <summary>
		/// Each call runs the procedure; results are not cached.
		/// </summary>
		public override IsFolderSyncableResult Execute(IsFolderSyncableParameter parameter)
		{
			return InternalExecute(parameter);
		}

		protected override string StoredProcedureName
		{
			get { return "sync_IsFolderSyncable"; }
		}
	}
}
