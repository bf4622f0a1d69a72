/*
 * Reads metadata rows tied to a content item by running sync_GetContentDependentMetadataDetail for
 * a content id and content language id. Each row gives a meta type, content id, language, value
 * and active flag. The base handler runs the query, while this class supplies the validation, the
 * two parameters, the column mapping, the parser and the perf-counter hooks. Execute caches
 * results in a static dictionary keyed on connection string name, content id and language id.
 * Every call first purges entries fetched more than a minute ago, then returns the cached result
 * or queries and stores a fresh one.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using Jallavik.WindowsServices.Common;

    public class GetContentDependentMetadataDetailHandler : QueryStoredProcHandler<GetContentDependentMetadataDetailResult, GetContentDependentMetadataDetailParameter, GetContentDependentMetadataDetailEntity, DBValueParser>
    {
        #region Fields

        private const string MetaTypeIdColumnName = "meta_type_id";

        private const string ContentIdColumnName = "content_id";

        private const string LanguageIdColumnName = "content_language";

        private const string MetaValueColumnName = "meta_value";

        private const string ActiveColumnName = "active";

        /// <summary>
        /// Shared by all instances of this handler; each value holds the result and the UTC time it
        /// was fetched.
        /// </summary>
        private static ConcurrentDictionary<string, Tuple<GetContentDependentMetadataDetailResult, DateTime>> _internalCache = new ConcurrentDictionary<string, Tuple<GetContentDependentMetadataDetailResult, DateTime>>();

        protected override ValidationResult ValidateParameter(GetContentDependentMetadataDetailParameter parameter)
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

            // Only null and zero are rejected, so a negative id such as -3 passes.
            if (parameter.ContentIdFilter == null || parameter.ContentIdFilter.Value == 0)
            {
                DebugWriter.WriteLine("ContentIdFilter cannot be NULL or Zero");
                return ValidationResult.Fail;
            }

            if (parameter.ContentLanguageId == null || parameter.ContentLanguageId.Value == 0)
            {
                DebugWriter.WriteLine("ContentLanguageId cannot be NULL or Zero.");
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


        protected override void ParseRecordSetToEntity(ref GetContentDependentMetadataDetailEntity entity, DBValueParser parser)
        {
            // Active and language come back as int, the content and meta type ids as long, and the
            // value as a string.
            entity.Active = parser.ParseIntValue(ActiveColumnName);
            entity.ContentId = parser.ParseLongValue(ContentIdColumnName);
            entity.LanguageId = parser.ParseIntValue(LanguageIdColumnName);
            entity.MetaTypeId = parser.ParseLongValue(MetaTypeIdColumnName);
            entity.MetaValue = parser.ParseStringValue(MetaValueColumnName);
        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            return new DBValueParser(reader);
        }


        protected override List<StoredProcParam> GetStoredProcParameters(GetContentDependentMetadataDetailParameter parameter)
        {
            // Appends to the base list the content id as Int64 under @ContentId and the language
            // id as Int32 under @Content_LanguageId.
            List<StoredProcParam> spParams = base.GetStoredProcParameters(parameter);

            //Add the other parameters required for the stored procedure.
            StoredProcParam spParam = new StoredProcParam();
            spParam.DatabaseType = DbType.Int64;
            spParam.Direction = ParameterDirection.Input;
            spParam.Name = "@ContentId";
            spParam.Value = parameter.ContentIdFilter;
            spParams.Add(spParam);

            spParam = new StoredProcParam();
            spParam.DatabaseType = DbType.Int32;
            spParam.Direction = ParameterDirection.Input;
            spParam.Name = "@Content_LanguageId";
            spParam.Value = parameter.ContentLanguageId;
            spParams.Add(spParam);

            return spParams;
        }

        public override GetContentDependentMetadataDetailResult Execute(GetContentDependentMetadataDetailParameter parameter)
        {
            DateTime now = DateTime.UtcNow;
            // The cutoff is one minute before now: an entry fetched at t=0 and checked at t=61s is
            // older than the t=1s cutoff, so it is purged.
            DateTime expiretime = now.AddMinutes(-1);
            Tuple<GetContentDependentMetadataDetailResult, DateTime> results = null;
            
            // All with an always-true lambda forces the lazy Where to run over every expired
            // entry; results is just the out slot for TryRemove and is cleared below.
            _internalCache.Where(t => t.Value.Item2 < expiretime).All(t =>
            {
                _internalCache.TryRemove(t.Key, out results);
                return true;
            });
            
            // Example: content id 42, language 1 and connection name Main give the key
            // "Main::42::1".
            string key = parameter.ConnectionStringName + "::" + parameter.ContentIdFilter.Value + "::" + parameter.ContentLanguageId.Value;
            
            results = null;
            if (!_internalCache.TryGetValue(key, out results))
            {
                // The fetch time is read after the query finishes, so expiry counts from when the
                // data arrived rather than from when the call began.
                results = new Tuple<GetContentDependentMetadataDetailResult, DateTime>(InternalExecute(parameter), DateTime.UtcNow);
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
                return "sync_GetContentDependentMetadataDetail";
            }
        }

        
        #endregion
    }
}
