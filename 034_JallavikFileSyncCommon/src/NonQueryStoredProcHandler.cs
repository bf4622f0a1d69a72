/*
 * Runs a stored procedure that returns no rows through Enterprise Library Data. InternalExecute
 * validates the parameter, builds a DbCommand from GetStoredProcParameters, executes it, then
 * reads the @Result return value into RawExecutionResult. Subclasses supply the procedure name and
 * the perf counter hooks, and they may override any step. RawExecutionResult holds -300 until an
 * outcome is known, -100 after failed validation, -200 when execution throws, and otherwise the
 * procedure's return value when it can be read. A failure while reading the result sets
 * ResultParsingExceptionOccured and leaves the code untouched.
 */
using System.Collections.Generic;

using Microsoft.Practices.EnterpriseLibrary.Data;

using System;
using System.Data;
using System.Data.Common;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Runs a non-query stored procedure on the database named by the parameter's connection string.
    /// </summary>
    /// <typeparam name="RTE">Result data to be returned to the Requester</typeparam>
    /// <typeparam name="BRTE">RTE's Business Rule Type Entity (i.e. 'RTE' contains 'BRTE')</typeparam>
    /// <typeparam name="PE">Parameter data object that will need to be passed to Handler to even do a query</typeparam>
    public abstract class NonQueryStoredProcHandler<RTE, BRTE, PE> where RTE : NonQueryResult<BRTE>, new() where BRTE : new() where PE : new()
    {
        /// <summary>
        /// Overwritten on every InternalExecute call and used to name the connection in error logs.
        /// </summary>
        protected string _connectionStringName;

        #region Public Methods

        public abstract RTE Execute(NonQueryParameter<PE> procParameterEntity);
        
        #endregion
        
        #region Protected Methods

        protected abstract void IncrementExceptionsGeneratedPerfCounter();
        protected abstract void IncrementTotalDatabaseWriteOperationsPerfCounter();

        protected abstract string StoredProcedureName { get; }

        protected virtual List<StoredProcParam> GetStoredProcParameters(NonQueryParameter<PE> procParameterEntity)
        {
            // The base list always starts with the @Result return-value parameter, which
            // ParseExecutionResult reads back by name. Overrides should call base and append to
            // the list. Size matters only for Output parameters in GetDbCommand.
            List<StoredProcParam> listOfParams = new List<StoredProcParam>();

            StoredProcParam spReturn = new StoredProcParam();
            spReturn.DatabaseType = System.Data.DbType.Int32;
            spReturn.Direction = ParameterDirection.ReturnValue;
            spReturn.Name = "@Result";
            spReturn.Value = null;
            spReturn.DRVersion = DataRowVersion.Default;
            spReturn.SourceColumn = null;
            spReturn.Size = int.MaxValue;

            listOfParams.Add(spReturn);

            return listOfParams;
        }

        protected virtual ValidationResult ValidateParameter(NonQueryParameter<PE> procParameterEntity)
        {
            // The checks run in order and stop at the first failure. An OperationValue of 0 counts
            // as missing.
            if (procParameterEntity == null)
            {
                DebugWriter.WriteLine("procParameterEntity cannot be NULL.");
                return ValidationResult.Fail;
            }

            if (string.IsNullOrEmpty(procParameterEntity.ConnectionStringName))
            {
                DebugWriter.WriteLine("ConnectionStringName cannot be NULL.");
                return ValidationResult.Fail;
            }

            if (procParameterEntity.OperationValue == 0)
            {
                DebugWriter.WriteLine("OperationValue cannot be NULL.");
                return ValidationResult.Fail;
            }

            // The existence check queries the database before anything runs. An unknown answer
            // (null) is treated the same as a missing procedure.
            bool? doesProcedureExistInDatabase = SqlHandler.CheckObjectExistence(this.StoredProcedureName, procParameterEntity.ConnectionStringName);

            if (!doesProcedureExistInDatabase.HasValue || !doesProcedureExistInDatabase.Value)
            {
                DebugWriter.WriteLine(string.Format("{0} does not exist in this database. Re-run database setup OR upgrade your database.", this.StoredProcedureName));
                return ValidationResult.Fail;
            }

            return ValidationResult.Pass;
        }

        protected virtual DbCommand GetDbCommand(Microsoft.Practices.EnterpriseLibrary.Data.Database db, NonQueryParameter<PE> procParameterEntity, RTE result)
        {            
            DbCommand dbCommand = db.GetStoredProcCommand(this.StoredProcedureName);
            List<StoredProcParam> param = this.GetStoredProcParameters(procParameterEntity);

            // The parameter list is stored on the result before the command is built, so callers
            // can inspect what was sent.
            result.Parameters = param;

            if (param != null && param.Count > 0)
            {
                for (int i = 0; i < param.Count; i++)
                {
                    // Each parameter is added by its direction. Any other direction, such as
                    // InputOutput, is left off the command.
                    if (param[i].Direction == System.Data.ParameterDirection.ReturnValue)
                    {
                        db.AddParameter(dbCommand, param[i].Name, param[i].DatabaseType, param[i].Direction, param[i].SourceColumn, param[i].DRVersion, param[i].Value);
                    }
                    else if (param[i].Direction == System.Data.ParameterDirection.Input)
                    {
                        db.AddInParameter(dbCommand, param[i].Name, param[i].DatabaseType, param[i].Value);
                    }
                    else if (param[i].Direction == System.Data.ParameterDirection.Output)
                    {
                        db.AddOutParameter(dbCommand, param[i].Name, param[i].DatabaseType, param[i].Size);
                    }
                }
            }
            return dbCommand;
        }

        protected virtual void ParseExecutionResult(Database db, DbCommand command, RTE result, NonQueryParameter<PE> procParameterEntity)
        {
            // A null return value leaves RawExecutionResult unchanged, and so does one that prints
            // as blank text, such as DBNull. A -200 from a failed execution therefore survives.
            object theResult = db.GetParameterValue(command, "@Result");
            if (theResult != null && theResult.ToString().Trim().Length > 0)
            {
                result.RawExecutionResult = Jallavik.FileSync.Common.DBValueParser.ParseIntRawValue(theResult);
            }
        }

        protected virtual void ExecuteSQLOnDatabase(Database db, DbCommand command, RTE result)
        {
            db.ExecuteNonQuery(command);
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// This is the whole execution path that subclass Execute methods are expected to call.
        /// Every outcome comes back in the returned result, with no exception rethrown from the
        /// execution or parsing steps.
        /// </summary>
        protected virtual RTE InternalExecute(NonQueryParameter<PE> procParameterEntity)
        {
            RTE result = new RTE();
            result.RawExecutionResult = -300; //No sure result yet

            ValidationResult validationResult = this.ValidateParameter(procParameterEntity);

            if(validationResult != ValidationResult.Pass)
            {
                // Validation failure returns before any connection or command is created, so
                // neither counter is touched.
                result.RawExecutionResult = -100;
                return result;
            }
            
            _connectionStringName = procParameterEntity.ConnectionStringName;

            DatabaseProviderFactory databaseProviderFactory = new DatabaseProviderFactory();
            Database db = databaseProviderFactory.Create(_connectionStringName);

            // The command is built outside the try, so errors from parameter building reach the
            // caller instead of becoming -200.
            DbCommand dbCommand = GetDbCommand(db, procParameterEntity, result);

            try
            {
                this.ExecuteSQLOnDatabase(db, dbCommand, result);
            }
            catch (Exception e)
            {
                // An execution error is logged with the connection name and the parameter,
                // counted, and kept on the result as InnerException.
                ConsoleWriter.WriteLine(WriterCategories.Join("database", "error"), "Error occured within connection string name: " + _connectionStringName);
                ConsoleWriter.WriteLine(e, args: procParameterEntity);
                
                this.IncrementExceptionsGeneratedPerfCounter();

                result.RawExecutionResult = -200;
                result.InnerException = e;
            }
            finally
            {
                // The write counter rises for every executed attempt, successful or not.
                IncrementTotalDatabaseWriteOperationsPerfCounter();
            }

            try
            {
                // Parsing runs even after a failed execution. If it throws, the exception is
                // counted and flagged, and RawExecutionResult keeps its earlier value.
                ParseExecutionResult(db, dbCommand, result, procParameterEntity);

                DebugWriter.WriteLine("database", string.Format("The {0} database call has operational summary: {1}.", this.StoredProcedureName, result.GetOperationSummary()));
            }
            catch(Exception e)
            {
                this.IncrementExceptionsGeneratedPerfCounter();

                ConsoleWriter.WriteLine(e, args: procParameterEntity);

                result.ResultParsingExceptionOccured = true;
            }
            
            return result;
        }
        #endregion
    }
}
