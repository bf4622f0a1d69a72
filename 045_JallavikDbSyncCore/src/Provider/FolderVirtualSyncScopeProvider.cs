/*
 * Builds folder-sync change queries for a set of folders. The constructor keeps the distinct
 * numeric ids from the "folderids" scope filter and creates a FolderSyncQueryBuilder for the
 * database and site versions held by the base class. GenerateSQLQueryForTable then hands the
 * builder the lowercased table name, the FilterScript query and the ids as a comma-separated list.
 */
using Microsoft.Synchronization.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;

using Jallavik.FileSync.Common;
using System.Text;

using Jallavik.DbSync.Core.Script;

namespace Jallavik.DbSync.Core.Provider
{
    internal class FolderVirtualSyncScopeProvider : BaseVirtualSyncScopeProvider
    {
        private FolderSyncQueryBuilder _queryBuilder;
        private List<string> _folderIds = new List<string>();

        internal FolderVirtualSyncScopeProvider(SyncSessionData syncSessionData, ConfigurationData syncConfigData, string[] scopeTables, ScopeTableCollection scopeDescription, string dbVersion, CmsVersion? siteVersion) : base (syncSessionData, syncConfigData, scopeTables, scopeDescription, dbVersion, siteVersion)
        {
            List<string> fileIds = null;
            if (syncSessionData.OptionalScopeFilters.TryGetValue("folderids", out fileIds) && fileIds != null)
            {
                // Distinct runs on the raw strings before the numeric check, so
                // ["12","abc","12","7"] keeps "12" and "7", while "7" and "07" would both stay.
                _folderIds.AddRange(fileIds.Distinct().Where(IsNumericId).ToList());
            }
            _queryBuilder = new FolderSyncQueryBuilder(_databaseVersion, _siteVersion);
 
        }

        private static bool IsNumericId(string id)
        {
            long value;
            return long.TryParse(id, out value);
        }

        protected override string GenerateSQLQueryForTable(ScopeTable ti, FilterScript script)
        {
            // At this point, we know this table is supposed to be included in folder sync.
            // So this will find out all applicable tables which need to be included in 
            // Folder Sync based on current site version.

            string queryText = string.Empty;
            // With no usable ids the method returns an empty string and never calls the builder.
            if (_folderIds != null && _folderIds.Count > 0)
            {
                StringBuilder folders = new StringBuilder();

                // Joins the ids with commas and no spaces, giving "12,7" for the example above.
                for (int i = 0; i < _folderIds.Count; i++)
                {
                    if (i == 0)
                    {
                        folders.Append(_folderIds[i]);
                    }
                    else
                    {
                        folders.Append("," + _folderIds[i]);
                    }
                }

                var folderIds = folders.ToString();
                queryText = _queryBuilder.GenerateFolderSyncQuery(ti.Name.ToLower(), script.ActualQuery, folderIds);
            }

            return queryText;
        }

    }
}
