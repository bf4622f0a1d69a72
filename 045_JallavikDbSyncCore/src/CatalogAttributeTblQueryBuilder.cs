/*
 * Builds WHERE clauses that pick catalog attribute rows to sync, and appends them to a
 * caller-supplied select statement. Both methods check the site version to choose plain or
 * _tracking tables and the alias that entry_id is read from. A row qualifies when its catalog
 * entry exists and the content row with the same id as the entry lies in the given folders or
 * passes the content filter. A timestamp clause on alias t is always ANDed at the end.
 */
using System;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CatalogAttributeTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public CatalogAttributeTblQueryBuilder(FileSync.Common.VersionDetail siteVersion) : base(siteVersion)
        {}

        /// <summary>
        /// folderIdFilter goes unchanged into an SQL in list, so the caller must supply a formatted
        /// id list.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var catalogEntryTableName = isTracking ? "catalog_entry_tbl_tracking" : "catalog_entry_tbl";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var folderTableName = isTracking ? "content_folder_tbl_tracking" : "content_folder_tbl";
            // In tracking mode entry_id is read from alias t, otherwise from c. The timestamp
            // clause always uses t.
            var alias = isTracking ? "t" : "c";

            // Catalog entries share their id with a content row (con.content_id = ce.entry_id), so
            // the folder test applies to the entry's own content, not to content its owner holds.
            var query = selectStatement + $@" where exists (select 'x' from {catalogEntryTableName} ce where ce.entry_id = {alias}.entry_id and exists
                                                        (select 'x' from {contentTableName} con 
                                                            inner join {folderTableName} cf on cf.folder_id = con.folder_id and
                                                                                                cf.folder_id in ({folderIdFilter})
                                                            where con.content_id = ce.entry_id
                                                        )
                                                     )
                                        and {TimestampFilterClause.Generate("t")}";

            return query;
        }

        /// <summary>
        /// Same chain as the folder query, with the folder join replaced by the ContentSyncFilter
        /// clause on alias con.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var catalogEntryTableName = isTracking ? "catalog_entry_tbl_tracking" : "catalog_entry_tbl";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var alias = isTracking ? "t" : "c";

            // The filter comes from the template's id-and-language clause, and the other three
            // arguments are passed as null.
            var query = selectStatement + $@" where exists (select 'x' from {catalogEntryTableName} ce 
                                                      where ce.entry_id = {alias}.entry_id and exists
                                                            (select 'x' from {contentTableName} con 
                                                             where con.content_id = ce.entry_id and
                                                             {BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null)} 
                                                            )
                                                     )
                                        and {TimestampFilterClause.Generate("t")}";
            return query;
        }
    }
}
