using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Example Bulk Insert NonQuery Stored Procedure. This Special Stored Proc inserts a cumulative set
    /// of data with bulk-insert columns into the database and then returns <i>the subset</i> of rows
    /// that were successfully created by that insert. The returned rows need not be the same
    /// row set that was passed into the Stored Proc for creation.
    /// </summary>
    #region Sample Bulk NonQuery Stored Procdure Handler + ADO.NET Sample Implementation

         public class BulkNonQueryStoredProcSampleHandler 
         : BulkNonQueryStoredProcHandler<
                BulkNonQueryStoredProcSampleResult, 
                BulkNonQueryStoredProcSampleResultEntity,
                DBValueParser, 
                SampleBulkInsertEntity>
             {      
                   public override BulkNonQueryStoredProcSampleResult Execute(NonQueryParameter<SampleBulkInsertEntity> parameter)
                    {
                        return InternalExecute(parameter);
                    }


                    #region RETURN RESULTS

                    //Specific To this result - Maps the returned IDs for the insert
                    protected override DBValueParser GetRecordParser(IDataReader reader)
                    {
                       return new DBValueParser(reader);
                    }

                    protected override void ParseRecordSetToEntity(BulkNonQueryStoredProcSampleResultEntity entity, DBValueParser parser)
                        {
                           entity.SampleBulkId = parser.ParseNullableGuidValue("SampleBulkId");
                           entity.SampleId =  parser.ParseNullableGuidValue("SampleId");
                        }

                   #endregion

                    #region Default Overrides

                     protected override void GetBulkParameterDetails(out string parameterName, out string parameterTypeName)
                         {
                        //  The Parameter Name is the Input Parameter Name used by this your stored procedure.
                            parameterName = "@InsertSVP";
                            parameterTypeName ="[udt_SampleBulkInsertEntity]";
                         }

                    //Specific To This DB Interaction
                      protected override ValidationResult ValidateParameter(NonQueryParameter<SampleBulkInsertEntity> parameter)
                        {
                            if (parameter == null || parameter.DataSourceEntity.Rows.Count < 1)
                                {
                                    ConsoleWriter.WriteLine("Parameter is NULL or No Rows Found.", 1);
                                    return ValidationResult.Fail;
                                }

                            for (int i = 0; i < parameter.DataSourceEntity.Rows.Count; i++)
                                {
                                    if (parameter.DataSourceEntity.Rows[i]["Column1"] == DBNull.Value
                                            || parameter.DataSourceEntity.Rows[i]["SampleBulkId"] == DBNull.Value)
                                        {
                                            ConsoleWriter.WriteLine(string.Format("A non-nullable column (Column1 {0}/ SampleBulkId {1}) is NULL.",
                                                parameter.DataSourceEntity.Rows[i]["Column1"] == DBNull.Value,
                                                parameter.DataSourceEntity.Rows[i]["SampleBulkId"] == DBNull.Value), 1);
                                            return ValidationResult.Fail;
                                        }
                                }
                            return ValidationResult.Pass;
                        }

                      protected override string StoredProcedureName { get { return "sp_BulkNonQueryStoredProcSample"; } }

                    protected override void IncrementExceptionsGeneratedPerfCounter()
                    {
                        JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                    }
                    protected override void IncrementTotalDatabaseWriteOperationsPerfCounter()
                    {
                        JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseWriteOperations();
                    }
                    #endregion
            }
    #endregion
}
