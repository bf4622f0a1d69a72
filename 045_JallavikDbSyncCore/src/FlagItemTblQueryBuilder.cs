/*
 * Builds SQL that keeps rows of the outer table t by flag definition and language, reaching
 * folders through flag_def_tbl and folder_flag_tbl. Three scopes are covered: definitions flagged
 * on listed folders, definitions flagged on folders with content picked by a content filter, and
 * any existing definition. Every method appends a correlated EXISTS subquery and the timestamp
 * clause for t to the caller's select statement. The site version from the base class picks the
 * _tracking tables when it passes the v85EWS check and the base tables otherwise.
 */
namespace Jallavik.DbSync.Core
{
    using System;
    using System.Linq;
    using Jallavik.FileSync.Common;

    /// <summary>
    /// Query builder for FlagItem table.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class FlagItemTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FlagItemTblQueryBuilder"/> class.
        /// </summary>
        /// <param name="siteVersion">The site version.</param>
        public FlagItemTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        {
        }

        /// <summary>
        /// FlagItem does not have a simple key to validate whether the record
        /// applies to the target directory, so the flag definition and folder flag
        /// tables are joined to ensure the flag definition and language of the record
        /// are used by a tracked folder.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <param name="folderIdFilter">The folder id filter clause.</param>
        /// <returns>The query.</returns>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // The chain runs from the flag definition, matched to t on flag_def_id and
            // flag_def_lang, to folder flag rows with the same id and language. In the folder flag
            // table the language column is named flag_def_language. The chain then reaches a
            // folder in the folderIdFilter list, which is pasted inside IN ( ).
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // Tracking form reading flag_def_tbl_tracking, folder_flag_tbl_tracking and
                // content_folder_tbl_tracking. A definition used by several listed folders still
                // counts once under EXISTS.
                return selectStatement + @" where exists (select 'x' from flag_def_tbl_tracking fd
                                                        inner join folder_flag_tbl_tracking ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl_tracking cf
                                                            on ff.folder_id = cf.folder_id 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                              and fd.flag_def_id = t.flag_def_id and fd.flag_def_lang = t.flag_def_lang
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form with flag_def_tbl, folder_flag_tbl and content_folder_tbl joined
                // in the same order.
                return selectStatement + @" where exists (select 'x' from flag_def_tbl fd
                                                        inner join folder_flag_tbl ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl cf
                                                            on ff.folder_id = cf.folder_id 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                              and fd.flag_def_id = c.flag_def_id and fd.flag_def_lang = c.flag_def_lang
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }

        }

        /// <summary>
        /// The flagitem combination of flagdefid, flagitemid and flagitemlanguage must 
        /// exist for content in a tracked directory/folder
        /// </summary>
        /// <param name="selectStatement">The select statement</param>
        /// <param name="template">The template</param>
        /// <returns>The sql query</returns>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The subquery has no WHERE: the content condition generated by
            // BaseSyncFilter<ContentSyncFilter> for alias con and the definition match sit in the
            // ON clause of the content join. As an inner join this filters the same way. A row is
            // kept when its definition is flagged on a folder holding at least one content row
            // that meets the condition.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // Tracking form, adding content_tracking joined on folder_id to the chain used by
                // the folder query.
                return selectStatement + @" where exists (select 'x' from flag_def_tbl_tracking fd
                                                        inner join folder_flag_tbl_tracking ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl_tracking cf
                                                            on ff.folder_id = cf.folder_id 
                                                        inner join content_tracking con
                                                            on con.folder_id = cf.folder_id
                                                            and " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                            and fd.flag_def_id = t.flag_def_id and fd.flag_def_lang = t.flag_def_lang
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form adding content to the flag_def_tbl, folder_flag_tbl and
                // content_folder_tbl chain.
                return selectStatement + @" where exists (select 'x' from flag_def_tbl fd
                                                        inner join folder_flag_tbl ff
                                                            on ff.flag_def_id = fd.flag_def_id and ff.flag_def_language = fd.flag_def_lang
                                                        inner join content_folder_tbl cf
                                                            on ff.folder_id = cf.folder_id 
                                                        inner join content con
                                                            on con.folder_id = cf.folder_id
                                                            and " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                            and fd.flag_def_id = c.flag_def_id and fd.flag_def_lang = c.flag_def_lang
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// FlagDefs tracking is controlled by the FlagDefTbl.
        /// </summary>
        /// <param name="selectStatement">The select statement.</param>
        /// <returns>The query.</returns>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            // No folder or content condition: only a flag definition row with the same id and
            // language is required, together with the timestamp clause for t.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.v85EWS, Version.SiteVersion))
            {
                // t is kept when flag_def_tbl_tracking has a row with its flag_def_id and
                // flag_def_lang.
                return selectStatement + @" where exists (select 'x' from flag_def_tbl_tracking fd 
                                                      where t.flag_def_id = fd.flag_def_id and t.flag_def_lang = fd.flag_def_lang)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Base-table form reading flag_def_tbl instead of its tracking copy.
                return selectStatement + @" where exists (select 'x' from flag_def_tbl fd 
                                                      where c.flag_def_id = fd.flag_def_id and c.flag_def_lang = fd.flag_def_lang)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
