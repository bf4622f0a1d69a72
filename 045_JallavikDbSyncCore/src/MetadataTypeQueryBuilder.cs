/*
 * Builds folder and content sync queries for a metadata type table by appending a WHERE clause to
 * a caller-supplied select aliased t. A metadata type row is kept when at least one content
 * metadata row with the same meta_type_id matches the folder list or content filter. Because the
 * test is an EXISTS, a type used by many items still appears once per outer row. Both methods
 * choose between the *_tracking tables and the base tables by the ShadowTable compatibility check
 * on Version.SiteVersion. Both end with the TimestampFilterClause condition for t.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// MetadataTypeQueryBuilder class
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class MetadataTypeQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public MetadataTypeQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// Joins content metadata to its content on id and language, then to the folder, so a type
        /// qualifies only when some content in a listed folder uses it. folderIdFilter is pasted
        /// into IN (...) and must be a non-empty value list.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_meta_tbl_tracking cmt
                                                        inner join content_tracking con on con.content_id = cmt.content_id and con.content_language = cmt.content_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                        cf.folder_id in (" + folderIdFilter + @")
                                                         where cmt.meta_type_id = t.meta_type_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from content_meta_tbl cmt
                                                        inner join content con on con.content_id = cmt.content_id and con.content_language = cmt.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                        cf.folder_id in (" + folderIdFilter + @")
                                                         where cmt.meta_type_id = t.meta_type_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Passes alias cmt to ContentSyncFilter, so the generated condition is evaluated against
        /// the metadata rows themselves and not against a joined content table.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_meta_tbl_tracking cmt 
                                                      where cmt.meta_type_id = t.meta_type_id and
                                                      " + ContentSyncFilter.GetInstance().Generate("cmt", template.GetIdAndLangClause(), null, null, null) + @"
                                                      ) and " + TimestampFilterClause.Generate("t");
            }

            return selectStatement + @" where exists (select 'x' from content_meta_tbl cmt 
                                                      where cmt.meta_type_id = t.meta_type_id and
                                                      " + ContentSyncFilter.GetInstance().Generate("cmt", template.GetIdAndLangClause(), null, null, null) + @"
                                                      ) and " + TimestampFilterClause.Generate("t");
        }
    }
}
