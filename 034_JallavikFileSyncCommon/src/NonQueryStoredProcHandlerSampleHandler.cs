/*
 * A sample handler for a non-query stored procedure: it supplies the procedure name, extends the
 * base parameter list with one Guid input, adds a validation rule, and routes the exception and
 * database-write counters to JallavikWinServicePerfCounters. Execute passes straight to the base
 * class's InternalExecute.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace Jallavik.FileSync.Common
{
    internal class NonQueryStoredProcHandlerSampleHandler : NonQueryStoredProcHandler<NonQueryStoredProcSampleResult, SampleEntityClass, SampleEntityClass>
    {
        protected override string StoredProcedureName
        {
            get { return "sp_NonQueryStoredProcHandlerSample"; }
        }

        public override NonQueryStoredProcSampleResult Execute(NonQueryParameter<SampleEntityClass> parameter)
        {
            return InternalExecute(parameter);
        }

        protected override List<StoredProcParam> GetStoredProcParameters(NonQueryParameter<SampleEntityClass> parameter)
        {
            // Starts from the base class parameters and appends @SampleProperty, so any parameters
            // the base defines come first.
            List<StoredProcParam> parameters = base.GetStoredProcParameters(parameter);

            StoredProcParam sampleParam = new StoredProcParam();
            sampleParam.DatabaseType = DbType.Guid;
            sampleParam.Direction = ParameterDirection.Input;
            sampleParam.Name = "@SampleProperty";
            sampleParam.Value = parameter.DataSourceEntity.SampleProperty;
            sampleParam.SourceColumn = null;
            parameters.Add(sampleParam);

            return parameters;
        }

        protected override ValidationResult ValidateParameter(NonQueryParameter<SampleEntityClass> parameter)
        {
            // Base validation runs first and any non-Pass result is returned unchanged; only then
            // is SampleProperty required, a missing value being logged and reported as Fail.
            ValidationResult result = base.ValidateParameter(parameter);
            if (result != ValidationResult.Pass)
            {
                return result;
            }

            if (!parameter.DataSourceEntity.SampleProperty.HasValue)
            {
                ConsoleWriter.WriteLine("SampleProperty must have a value");
                return ValidationResult.Fail;
            }

            return ValidationResult.Pass;
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        protected override void IncrementTotalDatabaseWriteOperationsPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseWriteOperations();
        }
    }
}
