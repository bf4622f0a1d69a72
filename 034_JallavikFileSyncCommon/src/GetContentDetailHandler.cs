/*
 * Fetches one content item's detail for a given id and language through sync_GetContentDetail, and
 * keeps results in a process-wide cache for about a minute. Execute purges old entries, then
 * serves a cached result or calls the base InternalExecute and stores what it returns. The
 * protected overrides supply the per-procedure pieces the base handler works with: parameter
 * checks, the procedure's inputs, a reader wrapper and the mapping of returned columns onto
 * GetContentDetailEntity. The counter overrides add to the shared exceptions and database-read
 * counters.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Service Stored Procedure Handler to Get Content Detail.
    /// Uses Stored Procedure = sync_GetContentDetail.
    /// </summary>
    public class GetContentDetailHandler : QueryStoredProcHandler<GetContentDetailResult, GetContentDetailParameter, GetContentDetailEntity, DBValueParser>
    {
        /* STORED PROCEDURE OUTPUT COLUMNS */
        private const string ContentIdColumnName = "content_id";
        /// <summary>
        /// Each name, like content_id above, must equal a column returned by the procedure, because
        /// ParseRecordSetToEntity reads values by these names.
        /// </summary>
        private const string LanguageIdColumnName = "content_language";
        private const string ContentHtmlColumnName = "content_html";
        private const string SummaryHtmlColumnName = "content_teaser";
        private const string MetadataImageRelPathColumnName = "image";
        private const string FolderIdColumnName = "folder_id";
        private const string SiteIdColumnName = "site_id";

        /// <summary>
        /// Base validation runs first, then each check returns at the first failure, so one debug
        /// message is written per rejected call; a ContentId of 0 or -3 fails because anything
        /// below 1 is refused.
        /// </summary>
        protected override ValidationResult ValidateParameter(GetContentDetailParameter parameter)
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

            //Make Sure Content Id Is Valid
            if (!parameter.ContentId.HasValue || parameter.ContentId.Value < 1)
            {
                DebugWriter.WriteLine("ContentId cannot be NULL or less than 1");
                return ValidationResult.Fail;
            }

            //Make Sure Language Id Is Valid
            if (!parameter.ContentLanguageId.HasValue || parameter.ContentLanguageId.Value < 1)
            {
                DebugWriter.WriteLine("ContentLanguageId cannot be NULL or less than 1");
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
        /// Fills the entity passed by reference in place rather than replacing it, taking each
        /// value from the current record by column name; ids are read as long and the language as
        /// int to fit the entity's properties.
        /// </summary>
        protected override void ParseRecordSetToEntity(ref GetContentDetailEntity entity, DBValueParser parser)
        {
            entity.ContentId = parser.ParseLongValue(ContentIdColumnName);
            entity.ContentHtml = parser.ParseStringValue(ContentHtmlColumnName);
            entity.LanguageId = parser.ParseIntValue(LanguageIdColumnName);
            entity.MetadataImageRelPath = parser.ParseStringValue(MetadataImageRelPathColumnName);
            entity.SummaryHtml = parser.ParseStringValue(SummaryHtmlColumnName);
            entity.FolderId = parser.ParseLongValue(FolderIdColumnName);
            entity.SiteId = parser.ParseLongValue(SiteIdColumnName);
        }

        protected override DBValueParser GetRecordParser(IDataReader reader)
        {
            return new DBValueParser(reader);
        }

        /// <summary>
        /// Extends the list built by the base class, keeping whatever it already holds, and adds
        /// the two inputs under the names the procedure declares; the values are the nullable ids
        /// as given.
        /// </summary>
        protected override List<StoredProcParam> GetStoredProcParameters(GetContentDetailParameter parameter)
        {
            var parameters = base.GetStoredProcParameters(parameter);
            var contentIdParam = new StoredProcParam();
            contentIdParam.DatabaseType = DbType.String;
            contentIdParam.Direction = ParameterDirection.Input;
            contentIdParam.Name = "@content_id";
            contentIdParam.Value = parameter.ContentId;
            parameters.Add(contentIdParam);

            var langIdParam = new StoredProcParam();
            langIdParam.DatabaseType = DbType.String;
            langIdParam.Direction = ParameterDirection.Input;
            langIdParam.Name = "@content_language";
            langIdParam.Value = parameter.ContentLanguageId;
            parameters.Add(langIdParam);

            return parameters;
        }

        public override GetContentDetailResult Execute(GetContentDetailParameter parameter) {
            // The cutoff is one minute back: an entry stored at 10:00:00 is still served at
            // 10:00:45, but a call at 10:01:05 has cutoff 10:00:05 and purges it.
            DateTime expiretime = DateTime.UtcNow.AddMinutes(-1);
            Tuple<GetContentDetailResult, DateTime> results;

            // Purging happens on each call before the lookup, so stale entries stay only until the
            // next call; ConcurrentDictionary allows removing entries while it is being
            // enumerated.
            foreach (var expire in _internalCache.Where(t => t.Value.Item2 < expiretime)) {
                _internalCache.TryRemove(expire.Key, out results);
            }

            // The key joins connection name, content id and language, for example
            // "Main::42::1033", so the same content on another database or language is cached
            // apart. Value is read only once both ids are known to be present.
            if (parameter == null || !parameter.ContentId.HasValue || !parameter.ContentLanguageId.HasValue) {
                // Requests missing either id bypass the cache, so no entry is ever stored for
                // them.
                return InternalExecute(parameter);
            }
            var key = parameter.ConnectionStringName + "::" + parameter.ContentId.Value + "::" + parameter.ContentLanguageId.Value;
            results = null;

            // The result is stored without being checked; if another thread stored the same key
            // meanwhile, the update delegate overwrites that entry with this one.
            if (!_internalCache.TryGetValue(key, out results)) {
                results = new Tuple<GetContentDetailResult, DateTime>(InternalExecute(parameter), DateTime.UtcNow);
                _internalCache.AddOrUpdate(key, results, (oldkey, oldvalue) => results);
            }

            return results.Item1;
        }

        /// <summary>
        /// Static, so all instances in the process share one cache; each value pairs a result with
        /// the UTC time it was fetched, which the purge compares against the cutoff.
        /// </summary>
        static ConcurrentDictionary<string, Tuple<GetContentDetailResult, DateTime>> _internalCache = new ConcurrentDictionary<string, Tuple<GetContentDetailResult, DateTime>>();

        protected override string StoredProcedureName
        {
            get { return "sync_GetContentDetail"; }
        }
    }
}
