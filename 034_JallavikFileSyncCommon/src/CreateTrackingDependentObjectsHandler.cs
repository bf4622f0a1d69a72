/*
 * Runs the sync_CreateTrackingDependentObjects stored procedure through the generic non-query
 * handler base, which Execute reaches via InternalExecute. The class supplies the procedure name
 * and a null check on top of the base validation. It also supplies hooks that report exceptions
 * and database write operations to the shared service counters.
 */
using System.Collections.Generic;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.FileSync.Common
{
    public class CreateTrackingDependentObjectsHandler : NonQueryStoredProcHandler<CreateTrackingDependentObjectsResult, CreateTrackingDependentObjectsEntity, CreateTrackingDependentObjectsParameter>
    {
        /// <summary>
        /// Adds no parameters of its own; the list is whatever the base builds from the parameter
        /// object.
        /// </summary>
        protected override List<StoredProcParam> GetStoredProcParameters(NonQueryParameter<CreateTrackingDependentObjectsParameter> parameter)
        {
            return base.GetStoredProcParameters(parameter);
        }

        public override CreateTrackingDependentObjectsResult Execute(NonQueryParameter<CreateTrackingDependentObjectsParameter> procParameterEntity)
        {
            return InternalExecute(procParameterEntity);
        }

        protected override ValidationResult ValidateParameter(NonQueryParameter<CreateTrackingDependentObjectsParameter> parameter)
        {
            // Base validation runs first and a Fail from it is returned unchanged; only then is
            // the null check applied.
            ValidationResult result = base.ValidateParameter(parameter);

            if (result == ValidationResult.Fail)
            {
                return result;
            }

            if (parameter == null)
            {
                DebugWriter.WriteLine("parameter cannot be NULL");
                return ValidationResult.Fail;
            }

            return ValidationResult.Pass;
        }

        protected override string StoredProcedureName
        {
            get { return "sync_CreateTrackingDependentObjects"; }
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
