/*
 * Selects localization object rows for folder and content syncs. Both methods find the row's own
 * entry in the object table by objectid, objectlanguage and objecttype, then join content in the
 * same language. Only entries of objecttype 0 take part in that join, so objects of any other type
 * never pass these filters. When the LocalizationTracking check passes, every table read is the
 * _tracking one; otherwise the base tables are read. The caller's statement must expose alias t,
 * which both the subquery and TimestampFilterClause.Generate("t") reference.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using Jallavik.FileSync.Common;

    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class LocalizationObjectTableQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public LocalizationObjectTableQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// Trace: a row with objecttype 0, objectid 42 and objectlanguage 2 is kept when content 42
        /// in language 2 has a folder_id listed in folderIdFilter, such as "3,7". The same row with
        /// objecttype 1 is dropped, because lob.objecttype = 0 fails in the join.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement + @" where exists 
                                            (select 'x' from localizationobjecttable_tracking lob
                                                inner join content_tracking con on con.content_id = lob.objectid and 
                                                                          con.content_language = lob.objectlanguage and 
                                                                          lob.objecttype = 0
                                                inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                                    cf.folder_id in (" + folderIdFilter + @")
                                                where lob.objectid = t.objectid and 
                                                      lob.objectlanguage = t.objectlanguage and 
                                                      t.objecttype = lob.objecttype
                                            )
                                        and " + TimestampFilterClause.Generate("t");
            }
            // The content join and the folder join must both succeed. Content whose folder row is
            // absent from content_folder_tbl is therefore not matched, even when its folder_id is
            // listed.
            return selectStatement + @" where exists 
                                            (select 'x' from localizationobjecttable lob
                                                inner join content con on con.content_id = lob.objectid and 
                                                                          con.content_language = lob.objectlanguage and 
                                                                          lob.objecttype = 0
                                                inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                                    cf.folder_id in (" + folderIdFilter + @")
                                                where lob.objectid = t.objectid and 
                                                      lob.objectlanguage = t.objectlanguage and 
                                                      t.objecttype = lob.objecttype
                                            )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// The generated content filter is built for alias con with no column names passed, and it
        /// sits in the join's ON condition. It narrows which content rows join; for an inner join
        /// this has the same effect as filtering in the WHERE.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalizationTracking, Version.SiteVersion))
            {
                return selectStatement + @" where exists 
                                            (select 'x' from localizationobjecttable_tracking lob
                                                inner join content_tracking con on con.content_id = lob.objectid and 
                                                                          con.content_language = lob.objectlanguage and lob.objecttype = 0 and 
                                                                          " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                where lob.objectid = t.objectid and 
                                                      lob.objectlanguage = t.objectlanguage and 
                                                      t.objecttype = lob.objecttype
                                            )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Same shape as the tracking branch, reading localizationobjecttable and content.
            return selectStatement + @" where exists 
                                            (select 'x' from localizationobjecttable lob
                                                inner join content con on con.content_id = lob.objectid and 
                                                                          con.content_language = lob.objectlanguage and lob.objecttype = 0 and 
                                                                          " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                where lob.objectid = t.objectid and 
                                                      lob.objectlanguage = t.objectlanguage and 
                                                      t.objecttype = lob.objecttype
                                            )
                                        and " + TimestampFilterClause.Generate("t");
        }
    }
}
