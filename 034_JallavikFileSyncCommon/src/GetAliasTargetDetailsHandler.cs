/*
 * Looks up an alias's target URL, alias type, enabled flag and query-string settings by running
 * the sync_GetAliasTargetDetails stored procedure for an alias name, site id and language id. The
 * base handler runs the query, and this class supplies the validation, the three input parameters,
 * the column-to-entity mapping, the parser and the perf-counter hooks. Execute wraps the query in
 * a process-wide cache keyed on connection string name, alias, site and language. Each call first
 * drops entries older than one minute, then returns a cached result or runs the query and stores
 * what it returns.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Data;

namespace Jallavik.FileSync.Common
{
    using Jallavik.WindowsServices.Common;
    
    public class GetAliasTargetDetailsHandler : QueryStoredProcHandler<GetAliasTargetDetailsResult, GetAliasTargetDetailsParameter, GetAliasTargetDetailsEntity, DBValueParser>
    {
        #region Fields

        private const string AliasTargetUrlColumnName = "urltargetnm";

        private const string AliasTypeIdColumnName = "AliasTypeID";

        private const string QueryStringColumnName = "QueryString";

        private const string QueryStringActionColumnName = "QueryStringAction";

        private const string EnabledColumnName = "IsEnabled";

        /// <summary>
        /// Static, so one cache serves every instance of this handler; each value pairs a query
        /// result with the UTC time it was fetched.
        /// </summary>
        private static ConcurrentDictionary<string, Tuple<GetAliasTargetDetailsResult, DateTime>> _internalCache = new ConcurrentDictionary<string, Tuple<GetAliasTargetDetailsResult, DateTime>>();

        protected override ValidationResult ValidateParameter(GetAliasTargetDetailsParameter parameter)
        {
            ValidationResult vr = base.ValidateParameter(parameter);

            if (vr == ValidationResult.Fail)
            {
                return vr;
            }

            if (parameter == null)
            {
                DebugWriter.WriteLine("parameter cannot be NULL");
                return ValidationResult.Fail;
            }
            
            if (string.IsNullOrEmpty(parameter.AliasName))
            {
                DebugWriter.WriteLine("AliasName cannot be NULL or BLANK");
                return ValidationResult.Fail;
            }

            if (parameter.SiteId == null)
            {
                DebugWriter.WriteLine("SiteId cannot be NULL or less than 1.");
                return ValidationResult.Fail;
            }

            // LanguageId must be 1 or more: 0 or -1 fails, 1 passes.
            if (parameter.LanguageId == null || parameter.LanguageId.Value < 1)
            {
                DebugWriter.WriteLine("LanguageId cannot be NULL or less than 1.");
                return ValidationResult.Fail;
            }

            return ValidationResult.Pass;
        }

        protected override void IncrementExceptionsGeneratedPerfCounter()
        {
            JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
        }

        protected override void HandleFinallyClauseInExecution()
        {
            JallavikWinServicePerfCounters.Default.IncrementTotalDatabaseReadOperations();
        }

        /// <summary>
        /// Copies one record onto the entity by type: strings for the URL and query string, ints
        /// for the alias type and action, and a bool for the enabled flag.
        /// </summary>
        protected override void ParseRecordSetToEntity(ref GetAliasTargetDetailsEntity entity, DBValueParser parser)
        {
            entity.AliasTargetUrl = parser.ParseStringValue(AliasTargetUrlColumnName);
            entity.AliasTypeId = parser.ParseIntValue(AliasTypeIdColumnName);
            entity.Enabled = parser.ParseBoolValue(EnabledColumnName);
            entity.QueryString = parser.ParseStringValue(QueryStringColumnName);
            entity.QueryStringAction = parser.ParseIntValue(QueryStringActionColumnName);
        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            return new DBValueParser(reader);
        }

        protected override List<StoredProcParam> GetStoredProcParameters(GetAliasTargetDetailsParameter parameter)
        {
            // Appends to the base class's list, with SiteId sent as Int64 and LanguageId as Int32;
            // names must match the procedure's parameters.
            List<StoredProcParam> spParams = base.GetStoredProcParameters(parameter);
            
            StoredProcParam spParam = new StoredProcParam();
            spParam.DatabaseType = DbType.String;
            spParam.Direction = ParameterDirection.Input;
            spParam.Name = "@aliasName";
            spParam.Value = parameter.AliasName;
            spParams.Add(spParam);

            spParam = new StoredProcParam();
            spParam.DatabaseType = DbType.Int64;
            spParam.Direction = ParameterDirection.Input;
            spParam.Name = "@siteId";
            spParam.Value = parameter.SiteId;
            spParams.Add(spParam);

            spParam = new StoredProcParam();
            spParam.DatabaseType = DbType.Int32;
            spParam.Direction = ParameterDirection.Input;
            spParam.Name = "@languageId";
            spParam.Value = parameter.LanguageId;
            spParams.Add(spParam);
            
            return spParams;
        }

        public override GetAliasTargetDetailsResult Execute(GetAliasTargetDetailsParameter parameter)
        {
            DateTime now = DateTime.UtcNow;
            // Entries fetched before this cutoff are expired: one cached at t=0 and checked at
            // t=90s faces a cutoff of t=30s, so it is removed and the query runs again.
            DateTime expiretime = now.AddMinutes(-1);
            Tuple<GetAliasTargetDetailsResult, DateTime> results = null;
      
            // Where is lazy, so All with an always-true lambda forces every expired entry to be
            // visited and removed; results is only the out slot for TryRemove.
            _internalCache.Where(t => t.Value.Item2 < expiretime).All(t =>
            {
                    _internalCache.TryRemove(t.Key, out results);
                    return true;
            });
            
            // Example: connection string name Main, alias home, SiteId 5 and LanguageId 1 give the
            // key "Main::home::5::1".
            string key = parameter.ConnectionStringName + "::" + parameter.AliasName + "::" + parameter.SiteId.Value + "::" + parameter.LanguageId.Value;

            results = null;
            if (!_internalCache.TryGetValue(key, out results))
            {
                // The timestamp is read after the query returns, so the minute of validity counts
                // from when the data was fetched.
                results = new Tuple<GetAliasTargetDetailsResult, DateTime>(InternalExecute(parameter), DateTime.UtcNow);
                // If another call stored the same key in the meantime, this entry replaces it.
                _internalCache.AddOrUpdate(key, results, (oldkey, oldvalue) => results);
            }

            return results.Item1;
        }

        #endregion

        #region Properties

        protected override string StoredProcedureName
        {
            get
            {
                return "sync_GetAliasTargetDetails";
            }
        }

        #endregion

    }
}
