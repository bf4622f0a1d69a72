/*
 * Runs the sync_UpdateLockersFromJallavik stored procedure as a non-query and returns its result
 * object. Execute passes the wrapped parameter straight to the base InternalExecute; the overrides
 * add no inputs beyond the base list, check only for a null parameter after base validation, and
 * count exceptions and database writes.
 */
using System.Collections.Generic;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Service Stored Procedure Handler to update the other scopes from the Jallavik scope.
    /// Uses Stored Procedure = sync_UpdateLockersFromJallavik.
    /// </summary>
    public class UpdateOtherScopesFromJallavikScopeHandler : NonQueryStoredProcHandler<UpdateOtherScopesFromJallavikScopeResult, UpdateOtherScopesFromJallavikScopeEntity, UpdateOtherScopesFromJallavikScopeParameter>
    {
        /// <summary>
        /// Returns the base list unchanged, so the procedure gets only what the base class
        /// supplies.
        /// </summary>
        protected override List<StoredProcParam> GetStoredProcParameters(NonQueryParameter<UpdateOtherScopesFromJallavikScopeParameter> parameter)
        {
            var parameters = base.GetStoredProcParameters(parameter);
            return parameters;
        }

        public override UpdateOtherScopesFromJallavikScopeResult Execute(NonQueryParameter<UpdateOtherScopesFromJallavikScopeParameter> procParameterEntity)
        {
            return InternalExecute(procParameterEntity);
        }

        protected override ValidationResult ValidateParameter(NonQueryParameter<UpdateOtherScopesFromJallavikScopeParameter> parameter)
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

            return ValidationResult.Pass;
        }

        protected override string StoredProcedureName
        {
            get { return "sync_UpdateLockersFromJallavik"; }
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        /// <summary>
        /// Counts a write rather than a read, unlike the query handlers, which count database
        /// reads.
        /// </summary>
        protected override void IncrementTotalDatabaseWriteOperationsPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseWriteOperations();
        }
    }
}
