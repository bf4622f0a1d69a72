/*
 * Builds SQL that keeps rows of the outer table t, matched on flag_def_id and flag_def_lang, only
 * when a folder flag row with the same definition and language exists for a relevant folder. The
 * folder is either in a list or holds content picked by a content filter. Each method appends a
 * correlated EXISTS subquery and the timestamp clause for t to the caller's select statement. The
 * site version in the base class chooses between the _tracking tables and the base tables.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using System.Linq;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder for FlagDef table.
    /// </summary>
   [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class FlagDefTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FlagDefTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public FlagDefTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// FlagDef matching the flagdefid and language must be present in the directory being tracked for sync
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="folderIdFilter">The folder id filter clause.</param>
        /// <returns>The query</returns>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The folder flag table names its language column flag_def_language while t uses
            // flag_def_lang, and both names appear in the match. For a v85EWS-compatible site
            // version folder_flag_tbl_tracking and content_folder_tbl_tracking are read, otherwise
            // folder_flag_tbl and content_folder_tbl.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // folderIdFilter is pasted inside IN ( ). A definition flagged on several listed
                // folders still yields one row because the test is EXISTS.
                return selectStatement + @" where exists (select 'x' from folder_flag_tbl_tracking ff
                                                        inner join content_folder_tbl_tracking cf
                                                            on ff.folder_id = cf.folder_id 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                        and ff.flag_def_id = t.flag_def_id and ff.flag_def_language = t.flag_def_lang
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form with the same join and the same match on definition id and
                // language.
                return selectStatement + @" where exists (select 'x' from folder_flag_tbl ff
                                                        inner join content_folder_tbl cf
                                                            on ff.folder_id = cf.folder_id 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                        and ff.flag_def_id = t.flag_def_id and ff.flag_def_language = t.flag_def_lang
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            

        }

        /// <summary>
        /// FlagDef matching the flagdefid and language must be associated with the content
        /// </summary>
        /// <param name="selectStatement">The select statement</param>
        /// <param name="template">The template</param>
        /// <returns>The query</returns>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The subquery has no WHERE: the content condition from
            // BaseSyncFilter<ContentSyncFilter> for alias con and the flag match with t both sit
            // in the ON clause of the content join. For inner joins this filters the same way a
            // WHERE would. A definition is kept when it is flagged on a folder that holds at least
            // one content row meeting the condition.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // Tracking form: folder_flag_tbl_tracking, content_folder_tbl_tracking and
                // content_tracking joined on folder_id.
                return selectStatement + @" where exists (select 'x' from folder_flag_tbl_tracking ff
                                                        inner join content_folder_tbl_tracking cf
                                                            on ff.folder_id = cf.folder_id
                                                        inner join content_tracking con
                                                            on con.folder_id = cf.folder_id
                                                            and " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                            and ff.flag_def_id = t.flag_def_id and ff.flag_def_language = t.flag_def_lang
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form using folder_flag_tbl, content_folder_tbl and content in the
                // same join order.
                return selectStatement + @" where exists (select 'x' from folder_flag_tbl ff
                                                        inner join content_folder_tbl cf
                                                            on ff.folder_id = cf.folder_id
                                                        inner join content con
                                                            on con.folder_id = cf.folder_id
                                                            and " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                            and ff.flag_def_id = t.flag_def_id and ff.flag_def_language = t.flag_def_lang
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
