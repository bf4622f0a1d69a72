namespace Jallavik.FileSync.Common
{
	using System;
	using System.Collections.Generic;
	using System.Data;
	using System.Data.Common;
	using Microsoft.Practices.EnterpriseLibrary.Data;

	/// <summary>
	/// The base class to execute a stored procedure that returns a recordset as output.
	/// It handles default `@Result` parameter.
	/// </summary>
	/// <typeparam name="R">The type of QueryResult collection</typeparam>
	/// <typeparam name="P">The type of QueryParameter</typeparam>
	/// <typeparam name="RT">The type of each QueryResult item</typeparam>
	/// <typeparam name="DVP">The type of DBValueParser</typeparam>
	public abstract class QueryStoredProcHandler<R, P, RT, DVP> where R : QueryResult<RT>, new() where P : QueryParameter where RT : new() where DVP : DBValueParser
	{
		private string _connectionStringName;

		/// <summary>
		/// Execute a stored proc with the given parameter and returns the type of the corresponding result.
		/// </summary>
		/// <param name="procParameterEntity">The parameters that used to call the stored proc.</param>
		/// <returns>all possible rows returned by the given query.</returns>
		public abstract R Execute(P procParameterEntity);

		protected abstract void IncrementExceptionsGeneratedPerfCounter();

		protected abstract void HandleFinallyClauseInExecution();

		protected abstract void ParseRecordSetToEntity(ref RT entity, DVP parser);

		/// <summary>Gets the database value-parser.</summary>
		/// <param name="reader">The reader.</param>
		protected abstract DVP GetRecordParser(IDataReader reader);

		/// <summary>
		/// Do not include schema.
		/// </summary>
		protected abstract string StoredProcedureName { get; }

		/// <summary>Actual execution of the stored proc.</summary>
		/// <param name="procParameterEntity">The entity that contains all necessary parameters to call the stored proc.</param>
		/// <returns>Returns the query result.</returns>
		protected R InternalExecute(P procParameterEntity)
		{
			R queryResult = new R();
			// Starts as Unknown so a result that never reaches the "@Result" parse still reports
			// an explicit state rather than zero.
			queryResult.RawExecutionResult = (int)DbCallResults.Unknown;
			ValidationResult validationResult = ValidateParameter(procParameterEntity);
			if (validationResult != ValidationResult.Pass)
			{
				// Returns before any connection is opened; Records stays null on this path, so
				// callers must not assume a list.
				queryResult.RawExecutionResult = (int)DbCallResults.ParameterInvalid;
				return queryResult;
			}

			// Stored on the instance, so one handler object should not run two executions at once.
			this._connectionStringName = procParameterEntity.ConnectionStringName;
			queryResult.Records = new List<RT>();

			DatabaseProviderFactory factory = new DatabaseProviderFactory();
			Database db = factory.Create(this._connectionStringName);
			DBPagingHelper pagingHelper = new DBPagingHelper();
			DbCommand command = GetDbCommand(db, procParameterEntity, queryResult);
			try
			{
				// With no parameters the procedure is called by name, which skips the built
				// command and any "@Result" value.
				if (command.Parameters != null && command.Parameters.Count > 0)
				{
					using (IDataReader reader = db.ExecuteReader(command))
					{
						HandleDataReaderOperations(queryResult, pagingHelper, reader, procParameterEntity);
					}
				}
				else  // no params
				{
					using (IDataReader reader = db.ExecuteReader(this.StoredProcedureName))
					{
						HandleDataReaderOperations(queryResult, pagingHelper, reader, procParameterEntity);
					}
				}
			}
			catch (Exception exp)
			{
				// MUST SKIP the queryResult.Records.Clear(); line here because we won't clear the last good
				// results.  We still may have caught a timeout for example and need the results
				ConsoleWriter.WriteLine(WriterCategories.Join("database", "error"), "Error occured within connection string name: " + this._connectionStringName);
				ConsoleWriter.WriteLine(exp, procParameterEntity);
				// Records already read are kept so a timeout part way through still returns the
				// rows gathered so far.
				this.IncrementExceptionsGeneratedPerfCounter();
				queryResult.RawExecutionResult = (int)DbCallResults.Exception;
				queryResult.InnerException = exp;
			}
			finally
			{
				// Runs on success and failure alike, so per-call counters count every attempt.
				this.HandleFinallyClauseInExecution();
			}

			try
			{
				// before returning the result, parse the sp's DB return value and update the orginal query result object.
				// this operation must be done after reader was disposed.
				this.ParseExecutionResult(db, command, queryResult);
				DebugWriter.WriteLine("database", string.Format("The {0} database call has operational summary: {1}.", this.StoredProcedureName, queryResult.GetOperationSummary()));
			}
			catch (Exception exp)
			{
				this.IncrementExceptionsGeneratedPerfCounter();
				ConsoleWriter.WriteLine(exp, procParameterEntity);
				// A parse failure keeps the execution result and rows, and only sets this flag.
				queryResult.ResultParsingExceptionOccured = true;
			}

			return queryResult;
		}

		protected virtual void ParseExecutionResult(Database db, DbCommand command, R result)
		{
			object returnResult = db.GetParameterValue(command, "@Result");
			// A null or blank return value leaves the earlier result, such as Exception or
			// Unknown, in place.
			if (returnResult != null && returnResult.ToString().Trim().Length > 0)
			{
				result.RawExecutionResult = DBValueParser.ParseIntRawValue(returnResult);
			}
		}

		/// <summary>Composes a DbCommand object.</summary>
		/// <param name="db">The db.</param>
		/// <param name="parameter">The parameters.</param>
		/// <param name="result">The query result.</param>
		protected virtual DbCommand GetDbCommand(Database db, P parameter, R result)
		{
			DbCommand command = db.GetStoredProcCommand(StoredProcedureName);
			List<StoredProcParam> storedProcParams = this.GetStoredProcParameters(parameter);
			result.Parameters = storedProcParams;
			if (storedProcParams == null || storedProcParams.Count == 0)
			{
				return command;
			}

			for (int i = 0; i < storedProcParams.Count; i++)
			{
				// Parameters with any other direction, such as InputOutput, are silently not
				// added.
				if (storedProcParams[i].Direction == ParameterDirection.ReturnValue)
				{
					db.AddParameter(
						command,
						storedProcParams[i].Name,
						storedProcParams[i].DatabaseType,
						ParameterDirection.ReturnValue,
						storedProcParams[i].SourceColumn,
						storedProcParams[i].DRVersion,
						storedProcParams[i].Value);
				}
				else if (storedProcParams[i].Direction == ParameterDirection.Input)
				{
					db.AddInParameter(command, storedProcParams[i].Name, storedProcParams[i].DatabaseType, storedProcParams[i].Value);
				}
				else if (storedProcParams[i].Direction == ParameterDirection.Output)
				{
					db.AddOutParameter(command, storedProcParams[i].Name, storedProcParams[i].DatabaseType, storedProcParams[i].Size);
				}
			}

			return command;
		}

		/// <summary>
		/// Gets the database stored proc parameters.
		/// </summary>
		/// <param name="parameter">The parameter.</param>
		/// <returns>The stored proc parameter.</returns>
		protected virtual List<StoredProcParam> GetStoredProcParameters(P parameter)
		{
			// Every derived handler should start from this list so the "@Result" return value is
			// always registered first.
			List<StoredProcParam> spParams = new List<StoredProcParam>();
			StoredProcParam spParamPassword = new StoredProcParam();
			spParamPassword.DatabaseType = DbType.Int32;
			spParamPassword.Direction = ParameterDirection.ReturnValue;
			spParamPassword.Name = "@Result";
			spParamPassword.Value = null;
			spParamPassword.DRVersion = DataRowVersion.Default;
			spParamPassword.SourceColumn = null;

			spParams.Add(spParamPassword);

			return spParams;
		}

		/// <summary>
		/// Validates the parameter.
		/// </summary>
		/// <param name="parameter">The parameter.</param>
		/// <returns>The validation result.</returns>
		protected virtual ValidationResult ValidateParameter(P parameter)
		{
			if (null == parameter)
			{
				DebugWriter.WriteLine("parameter cannot be NULL.");
				return ValidationResult.Fail;
			}

			if (string.IsNullOrEmpty(parameter.ConnectionStringName))
			{
				DebugWriter.WriteLine("ConnectionStringName cannot be NULL.");
				return ValidationResult.Fail;
			}

			// This adds a database round trip on every execution before the procedure itself runs.
			bool? objectExists = SqlHandler.CheckObjectExistence(this.StoredProcedureName, parameter.ConnectionStringName);
			{
				// A null answer from the existence check is treated the same as a missing
				// procedure.
				if (!objectExists.HasValue || !objectExists.Value)
				{
					DebugWriter.WriteLine(string.Format("{0} does not exist in this database. Re-run database setup OR upgrade your database.", this.StoredProcedureName));
					return ValidationResult.Fail;
				}
			}

			return ValidationResult.Pass;
		}

		private void HandleDataReaderOperations(R result, DBPagingHelper pagingHelper, IDataReader reader, P procParameterEntity)
		{
			DVP parser = this.GetRecordParser(reader);			
			// Paging state is reset per reader, so counts do not carry over between executions.
			pagingHelper.Reset(result);
			while (reader.Read())
			{
				// step 1: check if have reached specified storeage groups counts.
				if (pagingHelper.RecordsExceeded(result, procParameterEntity))
				{					
					// Stops before parsing the row that would exceed the limit; remaining rows are
					// left unread when the reader is disposed.
					return;
				}

				// step 2: insert record into result.
				RT entity = default(RT) == null ? new RT() : default(RT);
				this.ParseRecordSetToEntity(ref entity, parser);
				result.Records.Add(entity);
				
				// step 3: increment 
				pagingHelper.UpdateVersion(result, parser);
				pagingHelper.IncrementRecordCount();
			}
		}
	}
}
