/*
 * Runs sync_IsContentSyncable for one content item, language and profile, and turns each returned
 * row into an impediment, some with a suggested next step. The overrides give the base
 * QueryStoredProcHandler its validation, parameters, procedure name, record parser, row parsing
 * and performance-counter hooks. Execute only hands off to InternalExecute.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
	/// <summary>
	/// Checks whether a content item (in one language) can be synced under a profile, through
	/// sync_IsContentSyncable; the content counterpart of IsFolderSyncableHandler. Each row is an
	/// impediment.
	/// </summary>
	public class IsContentSyncableHandler : QueryStoredProcHandler<IsContentSyncableResult, IsContentSyncableParameter, ContentOrFolderSync.ImpedimentDetail, ImpedimentValueParser>
	{
		private const string ImpedimentColumnName = "impediment";

		protected override ValidationResult ValidateParameter(IsContentSyncableParameter parameter)
		{
			// The base checks run first, and a Fail from them is returned unchanged, before any of
			// this handler's own checks.
			ValidationResult baseValidationResult = base.ValidateParameter(parameter);
			if (baseValidationResult == ValidationResult.Fail)
			{
				return baseValidationResult;
			}

			// The checks below dereference parameter, so a null one fails here and is logged.
			if (parameter == null)
			{
				DebugWriter.WriteLine("parameter cannot be NULL");
				return ValidationResult.Fail;
			}

			// Each id must have a value of at least 1; for example, a ContentId of 0 or -5 is
			// logged and fails.
			if (!parameter.ContentId.HasValue || parameter.ContentId.Value < 1)
			{
				DebugWriter.WriteLine("ContentId cannot be NULL or less than 1");
				return ValidationResult.Fail;
			}

			if (!parameter.LanguageId.HasValue || parameter.LanguageId.Value < 1)
			{
				DebugWriter.WriteLine("LanguageId cannot be NULL or less than 1");
				return ValidationResult.Fail;
			}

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

		/// <summary>
		/// Counts one database read operation each time the base calls this hook.
		/// </summary>
		protected override void HandleFinallyClauseInExecution()
		{
			JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
		}

		protected override void ParseRecordSetToEntity(ref ContentOrFolderSync.ImpedimentDetail entity, ImpedimentValueParser parser)
		{
			// A new entity is made for each row and replaces whatever the caller passed through
			// ref.
			entity = new ContentOrFolderSync.ImpedimentDetail();
			entity.Value = parser.ParseImpedimentValue(ImpedimentColumnName);
			// Impediments not named here keep the default Suggestion; for example,
			// SuccessfulSyncHasNeverBeenRunBefore gets RunSuccessfulSyncFirst.
			switch (entity.Value)
			{
				case ContentOrFolderSync.Impediment.SuccessfulSyncHasNeverBeenRunBefore:
					entity.Suggestion = ContentOrFolderSync.ImpedimentSuggestion.RunSuccessfulSyncFirst;
					break;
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

		protected override List<StoredProcParam> GetStoredProcParameters(IsContentSyncableParameter parameter)
		{
			var parameters = base.GetStoredProcParameters(parameter);
			// The content and profile ids go as Int64 and the language as Int32, matching their
			// long? and int? properties. The profile id is sent as @p_scheduleid. Validation has
			// already ensured that all three have values.
			parameters.Add(new StoredProcParam { DatabaseType = DbType.Int64, Direction = ParameterDirection.Input, Name = "@p_incontentid", Value = parameter.ContentId });
			parameters.Add(new StoredProcParam { DatabaseType = DbType.Int32, Direction = ParameterDirection.Input, Name = "@p_inlanguageid", Value = parameter.LanguageId });
			parameters.Add(new StoredProcParam { DatabaseType = DbType.Int64, Direction = ParameterDirection.Input, Name = "@p_scheduleid", Value = parameter.ProfileId });
			return parameters;
		}

		public override IsContentSyncableResult Execute(IsContentSyncableParameter parameter)
		{
			return InternalExecute(parameter);
		}

		protected override string StoredProcedureName
		{
			get { return "sync_IsContentSyncable"; }
		}
	}

	/// <summary>Parameters of sync_IsContentSyncable.</summary>
	[Serializable]
	[DataContract]
	public class IsContentSyncableParameter : QueryParameter
	{
		[DataMember]
		public long? ContentId { get; set; }

		[DataMember]
		public int? LanguageId { get; set; }

		[DataMember]
		public long? ProfileId { get; set; }
	}

	/// <summary>The impediments sync_IsContentSyncable finds.</summary>
	[Serializable]
	[DataContract]
	public class IsContentSyncableResult : QueryResult<ContentOrFolderSync.ImpedimentDetail>
	{
		/// <summary>Parses the return code against this query's own result enum, falling back to UnParseable.</summary>
		public IsContentSyncableExecutionResult GetExecutionResult()
		{
			IsContentSyncableExecutionResult result;
			// A numeric text such as "-3" parses to that value even though the enum may not name
			// it, so UnParseable comes back only for text that is neither a number nor a member
			// name.
			return Enum.TryParse(this.RawExecutionResult.ToString(), true, out result) ? result : IsContentSyncableExecutionResult.UnParseable;
		}
	}
}
