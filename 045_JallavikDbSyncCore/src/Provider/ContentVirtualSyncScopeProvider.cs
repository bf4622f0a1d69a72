/*
 * Generates the content-filtered incremental query for a provider built on
 * BaseVirtualSyncScopeProvider, with the same logic as ContentParallelSyncProvider. The
 * constructor reads the "contentids" and "contentlanguages" optional filters. It then takes the
 * deduplicated lists from CollectionHelper.RemoveDuplicates only if that call succeeds.
 * GenerateSQLQueryForTable builds a ContentSyncFilterTemplate from the two lists and passes it to
 * ContentSyncQueryBuilder with the lowercased table name. It throws
 * DataForEntityFilterNotConsistentException when either list is empty or their counts differ.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class ContentVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        #region members

        private ContentSyncQueryBuilder _queryBuilder;

        /// <summary>
        /// For Content Id and Language
        /// </summary>
        private List<string> _contentIds = new List<string>();
        private List<string> _contentLanguages = new List<string>();

        #endregion members

        internal ContentVirtualSyncScopeProvider(SyncSessionData syncSessionData,
                                                 ConfigurationData syncConfigData,
                                                 string[] scopeTables,
                                                 ScopeTableCollection scopeDescription,
                                                 String dbVersion,
                                                 CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> filters = null;
            if (syncSessionData.OptionalScopeFilters.TryGetValue("contentids", out filters) && filters != null)
            {
                // The values are copied as given, without Distinct; duplicate handling is left to
                // RemoveDuplicates.
                _contentIds.AddRange(filters.ToList());
            }
            if (syncSessionData.OptionalScopeFilters.TryGetValue("contentlanguages", out filters) && filters != null)
            {
                _contentLanguages.AddRange(filters.ToList());
            }

            var lists = CollectionHelper.RemoveDuplicates(_contentIds, _contentLanguages);
            // A failed RemoveDuplicates leaves both lists exactly as read from the filters.
            if (true == lists.Success)
            {
                _contentIds = lists.IdCollection;
                _contentLanguages = lists.ValueCollection;
            }

            _queryBuilder = new ContentSyncQueryBuilder(_databaseVersion, _siteVersion);
        }

        /// <summary>
        /// True only when both lists are non-null, non-empty and of equal count. For example, 2 ids
        /// with 2 languages passes, while 2 ids with 1 language fails.
        /// </summary>
        private bool HaveConsistentContentData()
        {
            return (_contentIds != null
                    && _contentLanguages != null
                    && _contentIds.Count() > 0
                    && _contentLanguages.Count() > 0
                    && _contentIds.Count() == _contentLanguages.Count());
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            string query = String.Empty;

            // An empty filter does not yield an empty query here; it takes the exception branch
            // below.
            if (HaveConsistentContentData())
            {
                // Template Class for Content IDs and Languages
                var template = new ContentSyncFilterTemplate(_contentIds, _contentLanguages);
                // The template must be created before the builder consumes it.
                template.Create();

                query = this._queryBuilder.GenerateContentSyncQuery(ti.Name.ToLower(), script.ActualQuery, template);
            }
            else
            {
                // The message reports both counts, so 4 ids against 3 languages reads "Content Id
                // Count is 4 while Content Language Count is 3".
                throw new DataForEntityFilterNotConsistentException(string.Format("Content Id Count is {0} while Content Language Count is {1}. Both needs to be the same.", _contentIds.Count(), _contentLanguages.Count()));
            }

            return query;
        }
    }
}
