using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary> 
    /// Base class for the Bulk Non-query Stored Proc DB Handlers. 
    ///
    /// <para>BulkRowToEntity refers to the type of concrete objects
    /// returned by the stored procedure invoked by this handler per row.</para>
    ///
    /// <para>RecordParser refers to the type of custom parser used
    /// to translate the resulting database values into a consistent format
    /// usable by the concrete implementation's BulkRowToEntity type.</para>
    ///
    /// <para>ParameterEntity refers to the type of concrete, programmer-defined
    /// class used to pass data as parameters to the Stored Procedure.</para>
    ///
    /// <para>All abstract methods need to be explicitly implemented.</para>
    /// </summary> 
    public abstract class BulkNonQueryStoredProcHandler<RTE, BRTE, DPE, PE> : NonQueryStoredProcHandler<RTE, BRTE, PE>
                                                                                      where RTE: NonQueryResult<BRTE>, new ()
                                                                                      where BRTE : new()
                                                                                      where DPE : DBValueParser
                                                                                      where PE: new ()
    {
        protected abstract void GetBulkParameterDetails(out string parameterName, out string parameterTypeName);
        protected abstract DPE GetRecordParser(IDataReader reader);
        protected abstract void ParseRecordSetToEntity(BRTE entity, DPE parser);
        protected override void ExecuteSQLOnDatabase(Database db, DbCommand command, RTE result)
        {
            using (var reader = db.ExecuteReader(command))
                {
                   HandleDataReaderOperations(result, reader);
                }
         }

        protected override List<StoredProcParam> GetStoredProcParameters(NonQueryParameter<PE> procParameterEntity)
        {
          return null; //Since we are using the overridden GetDbCommand. This default implementation is redundant and unused.
        }

        protected override DbCommand GetDbCommand(Database db, NonQueryParameter<PE> procParameterEntity, RTE result)
        {
          var command = new System.Data.SqlClient.SqlCommand(StoredProcedureName);
          command.CommandType = CommandType.StoredProcedure;
          var _return_result = new System.Data.SqlClient.SqlParameter();
              _return_result.SqlDbType = SqlDbType.Int;
              _return_result.Direction = ParameterDirection.ReturnValue;
              _return_result.ParameterName = "@Result";
              _return_result.Value = null;
              _return_result.SourceVersion = DataRowVersion.Default;
              _return_result.SourceColumn = null;
              command.Parameters.Add(_return_result);

         
          string parameterName = null;
          string parameterType = null;
          this.GetBulkParameterDetails(out parameterName, out parameterType);
         
          var importParameter = command.Parameters.AddWithValue(parameterName, procParameterEntity.DataSourceEntity);
          importParameter.SqlDbType = SqlDbType.Structured;
          importParameter.TypeName = parameterType;
         
          return command;
        }

        private void HandleDataReaderOperations(RTE result, IDataReader reader)
            {
            DPE parser = this.GetRecordParser(reader);

            result.ExecutionResults = new List<BRTE>();

            while (reader.Read())
                {
                     BRTE dbRecord = new BRTE();

                    this.ParseRecordSetToEntity(dbRecord, parser);

                    result.ExecutionResults.Add(dbRecord);
                    }
                }

        }
    }
