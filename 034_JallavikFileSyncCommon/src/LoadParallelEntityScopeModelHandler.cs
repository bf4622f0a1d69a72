/*
 * Runs sync_LoadParallelEntityScopeModel as a database write. The parameter entity's target model
 * and entity-id hash key are appended to the parameters the base handler builds. Validation adds a
 * null check on the wrapper and its entity to the base checks. Execution goes through the base
 * InternalExecute, and failures and writes are counted on the service's exception and write
 * counters.
 */
using System.Collections.Generic;
using System.Data;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Loads the entities of a sync scope model into the database's parallel scope tables
    /// (sync_LoadParallelEntityScopeModel): the model and the hash key of the entity ids.
    /// </summary>
    public class LoadParallelEntityScopeModelHandler : NonQueryStoredProcHandler<LoadParallelEntityScopeModelResult, LoadParallelEntityScopeModelEntity, LoadParallelEntityScopeModelParameter>
    {
        protected override List<StoredProcParam> GetStoredProcParameters(NonQueryParameter<LoadParallelEntityScopeModelParameter> parameter)
        {
            List<StoredProcParam> parameters = base.GetStoredProcParameters(parameter);
            LoadParallelEntityScopeModelParameter entity = parameter.DataSourceEntity;
            // A null TargetModel is passed as null rather than 0; otherwise the enum goes as its
            // int value, e.g. a model of value 2 is sent as 2. The (object) cast gives both
            // branches of the conditional one type.
            parameters.Add(new StoredProcParam { DatabaseType = DbType.Int32, Direction = ParameterDirection.Input, Name = "@p_TargetModel", Value = entity.TargetModel.HasValue ? (object)(int)entity.TargetModel.Value : null });
            // The hash key is passed as a string exactly as the entity holds it, null included.
            parameters.Add(new StoredProcParam { DatabaseType = DbType.String, Direction = ParameterDirection.Input, Name = "@p_EntityIdHashKey", Value = entity.EntityIdHashKey });
            return parameters;
        }

        public override LoadParallelEntityScopeModelResult Execute(NonQueryParameter<LoadParallelEntityScopeModelParameter> procParameterEntity)
        {
            return InternalExecute(procParameterEntity);
        }

        protected override ValidationResult ValidateParameter(NonQueryParameter<LoadParallelEntityScopeModelParameter> parameter)
        {
            ValidationResult baseValidationResult = base.ValidateParameter(parameter);
            if (baseValidationResult == ValidationResult.Fail)
            {
                return baseValidationResult;
            }
            // This is reached only when base validation passed. A null wrapper or a null
            // DataSourceEntity fails here, because GetStoredProcParameters reads
            // entity.TargetModel with no null check of its own.
            return parameter == null || parameter.DataSourceEntity == null ? ValidationResult.Fail : ValidationResult.Pass;
        }

        protected override string StoredProcedureName
        {
            get { return "sync_LoadParallelEntityScopeModel"; }
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        protected override void IncrementTotalDatabaseWriteOperationsPerfCounter()
        {
            // This procedure changes data, so it is counted as a write rather than a read.
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseWriteOperations();
        }
    }
}
