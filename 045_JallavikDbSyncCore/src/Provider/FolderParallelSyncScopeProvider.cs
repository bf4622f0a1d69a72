/*
 * Produces the incremental-change query for a scope filtered by folder ids. The constructor reads
 * the distinct values of the "folderids" optional filter. GenerateSQLQueryForTable quotes each id
 * and joins them with commas for FolderSyncQueryBuilder, together with the lowercased table name
 * and the filter script's query. No ids means an empty result, which the base class rejects with
 * an exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Jallavik.DbSync.Core.Script;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core.Provider
{
    internal class FolderParallelSyncScopeProvider : BaseParallelSyncProvider
    {
        #region members

        private FolderSyncQueryBuilder _queryBuilder;

        /// <summary>
        /// For Folder Ids
        /// </summary>
        private List<string> _folderIds = new List<string>();

        #endregion members

        public FolderParallelSyncScopeProvider(SyncSessionData syncSessionData,
                                               ConfigurationData syncConfigData,
                                               string[] scopeTables,
                                               ScopeTableCollection scopeDescription,
                                               String dbVersion,
                                               CmsVersion? siteVersion)
            : base(syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> filters = null;
            // Without the key, or with a null list, _folderIds stays empty.
            if (syncSessionData.OptionalScopeFilters.TryGetValue("folderids", out filters) && filters != null)
            {
                // Distinct compares exact strings, so " 5" and "5" are both kept.
                _folderIds.AddRange(filters.Distinct().ToList());
            }
            _queryBuilder = new FolderSyncQueryBuilder(_databaseVersion, _siteVersion);
        }

        protected override String GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            string query = String.Empty;

            if (_folderIds != null && _folderIds.Count() > 0)
            {
                var sb = new StringBuilder();
                for (int i = 0; i < _folderIds.Count(); i++)
                {
                    // Null ids become empty strings and single quotes are doubled. For example,
                    // ids 10 and a'b become '10','a''b'.
                    string id = (_folderIds[i] ?? String.Empty).Replace("'", "''");
                    if (0 == i)
                    {
                        sb.Append("'" + id + "'");
                    }
                    else
                    {
                        sb.Append(",'" + id + "'");
                    }
                }

                string folderIdsString = sb.ToString();

                // The quoted list is passed as one string; the builder receives no count.
                query = this._queryBuilder.GenerateFolderSyncQuery(ti.Name.ToLower(), script.ActualQuery, folderIdsString);
            }

            return query;
        }
    }
}
