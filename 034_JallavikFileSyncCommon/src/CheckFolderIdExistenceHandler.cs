namespace Jallavik.FileSync.Common
{
	using System;
	using System.Collections.Generic;
	using System.Data;
	using System.Text;

	/// <summary>
	/// Provides data access service to sync_CheckFolderIdExistence store proc.
	/// </summary>
	public class CheckFolderIdExistenceHandler : QueryStoredProcHandler<CheckFolderIdExistenceResult, CheckFolderIdExistenceParameter, CheckFolderIdExistenceEntity, DBValueParser>
	{
		/// <summary>Validates the parameter.</summary>
		/// <param name="parameter">The parameter.</param>
		/// <returns>validation result</returns>
		protected override ValidationResult ValidateParameter(CheckFolderIdExistenceParameter parameter)
		{
			ValidationResult baseValidationResult = base.ValidateParameter(parameter);
			if (baseValidationResult == ValidationResult.Fail)
			{
				return baseValidationResult;
			}

			// The base check already rejects null, so this only matters if the base changes.
			if (parameter == null)
			{
				DebugWriter.WriteLine("parameter cannot be NULL");
				return ValidationResult.Fail;
			}

			if (parameter.FolderIds == null || parameter.FolderIds.Count == 0)
			{
				DebugWriter.WriteLine("FolderIds cannot be NULL or EMPTY");
				return ValidationResult.Fail;
			}

			return ValidationResult.Pass;
		}

		/// <summary>Increments the exceptions generated perf counter.</summary>
		protected override void IncrementExceptionsGeneratedPerfCounter()
		{
			JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
		}

		/// <summary>Handles the finally clause in execution.</summary>
		protected override void HandleFinallyClauseInExecution()
		{
			JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
		}

		/// <summary>Parses the record set to entity.</summary>
		/// <param name="entity">The entity.</param>
		/// <param name="parser">The parser.</param>
		protected override void ParseRecordSetToEntity(ref CheckFolderIdExistenceEntity entity, DBValueParser parser)
		{
			// The entity passed in is replaced, so each row gets its own instance.
			entity = new CheckFolderIdExistenceEntity();
			entity.FolderId = parser.ParseLongValue("folder_id");
			entity.ExistsRawValue = parser.ParseIntValue("folder_exists");
		}

		/// <summary>Gets the record parser.</summary>
		/// <param name="reader">The reader.</param>
		/// <returns>Db parser</returns>
		protected override DBValueParser GetRecordParser(IDataReader reader)
		{
			return new DBValueParser(reader);
		}

		/// <summary>Gets the stored proc parameters.</summary>
		/// <param name="parameter">The parameter.</param>
		/// <returns>Stored Proc parameters</returns>
		protected override List<StoredProcParam> GetStoredProcParameters(CheckFolderIdExistenceParameter parameter)
		{
			List<StoredProcParam> spParams = base.GetStoredProcParameters(parameter);
			StoredProcParam spParam = new StoredProcParam();
			spParam.DatabaseType = DbType.String;
			spParam.Direction = ParameterDirection.Input;
			spParam.Name = "@p_folder_ids";
			StringBuilder folderIdBuilder = new StringBuilder();
			if (parameter.FolderIds != null && parameter.FolderIds.Count > 0)
			{
				for (int i = 0; i < parameter.FolderIds.Count; i++)
				{
					if (i == 0)
					{
						// Ids are joined with commas and no spaces, e.g. 5, 12 and 40 give
						// "5,12,40"; the procedure has to split this string.
						folderIdBuilder.Append(parameter.FolderIds[i].ToString());
					}
					else
					{
						folderIdBuilder.Append("," + parameter.FolderIds[i].ToString());
					}
				}
			}

			spParam.Value = folderIdBuilder.ToString();
			spParams.Add(spParam);
			return spParams;
		}

		/// <summary>Executes the stored proc with the specified parameter.</summary>
		/// <param name="parameter">The parameter.</param>
		/// <returns>
		/// Returns the folder id existence result.
		/// </returns>
		public override CheckFolderIdExistenceResult Execute(CheckFolderIdExistenceParameter parameter)
		{
			return this.InternalExecute(parameter);
		}

		/// <summary>Gets the name of the stored procedure.</summary>
		protected override string StoredProcedureName
		{
			get { return "sync_CheckFolderIdExistence"; }
		}
	}
}
