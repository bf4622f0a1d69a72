/*
 * Builds WHERE clauses that pick catalog type attribute rows to sync, and appends them to a
 * caller-supplied select statement. Both methods check the site version to choose plain or
 * _tracking tables and the alias that product_type_id is read from. The row's product_type_id is
 * matched to an xml collection, that collection's owning user is found, and the row qualifies if
 * that user owns content in the given folders or content passing the content filter. The timestamp
 * clause for alias t is ANDed last.
 */
using System;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CatalogTypeAttributeTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Stores the site version through the base class, where it is read back as Version.
        /// </summary>
        public CatalogTypeAttributeTblQueryBuilder(FileSync.Common.VersionDetail siteVersion) : base(siteVersion)
        {}

        /// <summary>
        /// folderIdFilter enters an SQL in list unchanged and must already be a valid id list.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var xmlCollectionTableName = isTracking ? "Xml_Collection_Tbl_tracking" : "Xml_Collection_Tbl";
            var userTableName = isTracking ? "users_tracking" : "users";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var folderTableName = isTracking ? "content_folder_tbl_tracking" : "content_folder_tbl";
            // Tracking mode reads product_type_id from alias t, otherwise from c. The timestamp
            // clause always uses t.
            var alias = isTracking ? "t" : "c";

            // The test is on the collection owner's content, not on the attribute itself. For
            // example, if collection 40 belongs to user 6, an attribute with product_type_id 40
            // qualifies when user 6 owns content in a listed folder.
            var query = selectStatement + $@" where exists (select 'x' from {xmlCollectionTableName} x 
                                                        where {alias}.product_type_id = x.xml_collection_id and exists 
                                                            (select 'x' from {userTableName} usr 
                                                                where x.user_id = usr.user_id and exists 
                                                                    (select 'x' from {contentTableName} con  
                                                                        inner join {folderTableName} cf on cf.folder_id = con.folder_id and 
                                                                                                            cf.folder_id in ({folderIdFilter})
                                                                        WHERE con.user_id = usr.user_id
                                                                    )
                                                            )
                                                     )
                                        and {TimestampFilterClause.Generate("t")}";

            return query;
        }

        /// <summary>
        /// Same three-level chain as the folder query, with the folder join replaced by the
        /// ContentSyncFilter clause on alias con.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var xmlCollectionTableName = isTracking ? "Xml_Collection_Tbl_tracking" : "Xml_Collection_Tbl";
            var userTableName = isTracking ? "users_tracking" : "users";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var alias = isTracking ? "t" : "c";

            // The filter comes from the template's id-and-language clause, and the other three
            // arguments to Generate are passed as null. This clause is appended to the select
            // statement directly, with no space added between them.
            var query = selectStatement + $@"where exists (select 'x' from {xmlCollectionTableName} x where {alias}.product_type_id = x.xml_collection_id and exists 
                                                        (select 'x' from {userTableName} usr where x.user_id = usr.user_id and exists 
                                                            (select 'x' from {contentTableName} con WHERE con.user_id = usr.user_id and 
                                                             {BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null)}
                                                            )
                                                        )
                                                    )
                                       and {TimestampFilterClause.Generate("t")}";
            return query;
        }
    }
}
