/*
 * Filters rows of the media default table, which reach content in two hops. First, the row's
 * product_type_id names an xml_collection_tbl row. Second, that collection's user_id must belong
 * to a user who owns content passing the folder or content test. When the LocalizationTracking
 * check passes, the _tracking tables are read; otherwise the base tables are read. Each method
 * ends with an AND of the clause TimestampFilterClause.Generate builds for alias t.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using Jallavik.DbSync.Core;
    using Jallavik.FileSync.Common;

    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class MediaDefaultTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public MediaDefaultTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// Trace: a row with product_type_id 4 is kept when collection 4 has user_id 12 and user 12
        /// has a content row, matched by con.user_id, whose folder is in folderIdFilter. That
        /// content needs no other link to the collection than sharing the user.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from xml_collection_tbl_tracking x where x.xml_collection_id = t.product_type_id and exists
                                                        (select 'x' from users_tracking usr 
                                                            inner join content_tracking con on con.user_id = usr.user_id 
                                                            inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                                cf.folder_id in (" + folderIdFilter + @")
                                                            where x.user_id = usr.user_id 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // The inner EXISTS refers to x from the enclosing subquery, so it is evaluated for
            // each collection row. The users join only requires that the user row exists, since
            // con.user_id is compared with usr.user_id.
            return selectStatement + @" where exists (select 'x' from xml_collection_tbl x where x.xml_collection_id = c.product_type_id and exists
                                                        (select 'x' from users usr 
                                                            inner join content con on con.user_id = usr.user_id 
                                                            inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                                cf.folder_id in (" + folderIdFilter + @")
                                                            where x.user_id = usr.user_id 
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// The generated filter for alias con, with no column names passed, is a condition on the
        /// user's content rows. A collection is accepted when any content of its user passes,
        /// whatever the collection itself holds.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement +
                                @" where exists (select 'x' from xml_collection_tbl_tracking x 
                                                        where x.xml_collection_id = t.product_type_id and exists
                                                            (select 'x' from users_tracking usr 
                                                                inner join content_tracking con on con.user_id = usr.user_id 
                                                                where x.user_id = usr.user_id and 
                                                                " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                            )
                                                        )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Same structure as the tracking branch, over xml_collection_tbl, users and content.
            return selectStatement +
                                   @" where exists (select 'x' from xml_collection_tbl x 
                                                        where x.xml_collection_id = c.product_type_id and exists
                                                            (select 'x' from users usr 
                                                                inner join content con on con.user_id = usr.user_id 
                                                                where x.user_id = usr.user_id and 
                                                                " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                            )
                                                        )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
