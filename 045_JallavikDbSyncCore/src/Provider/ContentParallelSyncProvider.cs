/*
 * Produces the incremental-change query for a content scope from two optional filters,
 * "contentids" and "contentlanguages", which are treated as parallel lists. The constructor reads
 * both lists as given and then replaces them with the output of CollectionHelper.RemoveDuplicates,
 * but only when that call reports Success. GenerateSQLQueryForTable requires both lists to be
 * non-empty and of equal length. It wraps them in a ContentSyncFilterTemplate for
 * ContentSyncQueryBuilder, and throws DataForEntityFilterNotConsistentException otherwise.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class ContentParallelSyncProvider : BaseParallelSyncProvider
    {
        #region members

        private ContentSyncQueryBuilder _queryBuilder;

        /// <summary>
        /// For Content Id and Language
        /// </summary>
        private List<string> _contentIds = new List<string>();
        private List<string> _contentLanguages = new List<string>();

        #endregion members

        public ContentParallelSyncProvider(SyncSessionData syncSessionData,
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
                // No Distinct is applied here; duplicates are left to RemoveDuplicates below.
                _contentIds.AddRange(filters.ToList());
            }
            if (syncSessionData.OptionalScopeFilters.TryGetValue("contentlanguages", out filters) && filters != null)
            {
                _contentLanguages.AddRange(filters.ToList());
            }

            var lists = CollectionHelper.RemoveDuplicates(_contentIds, _contentLanguages);
            // When Success is false, both lists keep the values as read, duplicates included.
            if (true == lists.Success)
            {
                _contentIds = lists.IdCollection;
                _contentLanguages = lists.ValueCollection;
            }

            _queryBuilder = new ContentSyncQueryBuilder(_databaseVersion, _siteVersion);
        }

        /// <summary>
        /// For example, 3 ids with 3 languages gives true, while 3 ids with 2 languages, or 0 with
        /// 0, gives false.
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

            // Unlike the single-list providers, an empty or mismatched filter throws here instead
            // of returning an empty query.
            if (HaveConsistentContentData())
            {
                // Template Class for Content IDs and Languages
                var template = new ContentSyncFilterTemplate(_contentIds, _contentLanguages);
                // Create is called before the template is handed to the query builder.
                template.Create();

                query = this._queryBuilder.GenerateContentSyncQuery(ti.Name.ToLower(), script.ActualQuery, template);
            }
            else
            {
                // An empty filter produces "Content Id Count is 0 while Content Language Count is
                // 0".
                throw new DataForEntityFilterNotConsistentException(string.Format("Content Id Count is {0} while Content Language Count is {1}. Both needs to be the same.", _contentIds.Count(), _contentLanguages.Count()));
            }

            return query;
        }
    }
}
