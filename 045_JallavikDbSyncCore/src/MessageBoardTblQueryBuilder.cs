/*
 * Builds three sync queries for a message board table (by folder, by content filter and for
 * user-generated content), each by appending a WHERE clause to a select the caller supplies. Every
 * method first runs the ShadowTable compatibility check on Version.SiteVersion from the base
 * class. When it passes, the subqueries read the *_tracking tables; otherwise they read the base
 * tables. Rows are tied to their owner through ObjectID and ObjectType: type 0 matches content by
 * id and language, 1 matches users and 2 matches community groups. Every query ends with the
 * clause TimestampFilterClause builds for alias t.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// MessageBoardTblQueryBuilder class
    /// </summary>
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    [QueryBuilderClass]
    public class MessageBoardTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder
    {
        public MessageBoardTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// Keeps a row when the content it points at (ObjectType 0, matched on id and language)
        /// lies in one of the listed folders. folderIdFilter is spliced verbatim into IN (...), so
        /// it must be a non-empty comma-separated list: for example "12,15" yields cf.folder_id in
        /// (12,15), while an empty string gives IN (), which is not valid SQL.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            // Both branches build the same condition shape; only the table names and the
            // correlating alias differ.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_tracking con
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where t.ObjectID = con.content_id and 
                                                              t.LanguageID = con.content_language and 
                                                              t.ObjectType = 0  --APP RI w/type
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // This branch correlates on alias c, while the trailing timestamp clause uses t, so
            // the caller's select must define both aliases.
            return selectStatement + @" where exists (select 'x' from content con
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where c.ObjectID = con.content_id and 
                                                              c.LanguageID = con.content_language and 
                                                              c.ObjectType = 0  --APP RI w/type
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps a row when its content (type 0, same id and language) satisfies the condition
        /// ContentSyncFilter builds for alias con from the template's id-and-language clause.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            // The generated filter text follows a literal "and", so it must be a complete boolean
            // expression by itself.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content_tracking con
                                                        where t.ObjectID = con.content_id and 
                                                              t.LanguageID = con.content_language and 
                                                              t.ObjectType = 0 and --APP RI w/type
                                                              " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }

            // Base-table form of the same test, correlated through alias c.
            return selectStatement + @" where exists (select 'x' from content con
                                                        where c.ObjectID = con.content_id and 
                                                              c.LanguageID = con.content_language and 
                                                              c.ObjectType = 0 and --APP RI w/type
                                                              " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @" 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
        }

        /// <summary>
        /// Keeps a row when its owner exists: content for type 0, a user for type 1 or a community
        /// group for type 2. A fourth test keeps a row when a type 3 row shares its message id and
        /// the nested user test succeeds.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.ShadowTable, Version.SiteVersion))
            {
                // The ORed EXISTS tests are wrapped in one parenthesis so the trailing AND with
                // the timestamp clause applies to all of them; without it, AND would bind only to
                // the last test.
                return selectStatement + @" where (exists (select 'x' from dbo.content_tracking con 
                                                      where con.content_id = t.objectid and con.content_language = t.LanguageID and t.objecttype = 0)
                                        or exists (select 'x' from dbo.users_tracking usr 
                                                   where usr.user_id = t.objectid and t.objecttype =1)
                                        or exists (select 'x' from dbo.community_group_tbl_tracking cg 
                                                   where cg.group_id = t.objectid and t.objecttype = 2)
                                        -- Defect: 69845 -Start
                                        -- Replies are stored in messageboard_tbl referring back to the original messageid
                                        or exists (select 'x' from messageboard_tbl_tracking m 
                                                   where exists (select 'x' from messageboard_tbl_tracking m0 
                                                                 where objecttype = 1 and exists (select 'x' from dbo.users_tracking usr 
                                                                                                  where usr.user_id = m0.objectid and m0.objecttype in (1)))
                                                   and m.objecttype = 3 and m.messageid = t.messageid)	
                                        -- Defect: 69845 -End
                                        ) and " + TimestampFilterClause.Generate("t");
            }

            // Base-table form of the same four tests; the first three correlate through alias c,
            // while the message id test still uses t.messageid.
            return selectStatement + @" where (exists (select 'x' from dbo.content con 
                                                      where con.content_id = c.objectid and con.content_language = c.LanguageID and c.objecttype = 0)
                                        or exists (select 'x' from dbo.users usr 
                                                   where usr.user_id = c.objectid and c.objecttype =1)
                                        or exists (select 'x' from dbo.community_group_tbl cg 
                                                   where cg.group_id = c.objectid and c.objecttype = 2)
                                        -- Defect: 69845 -Start
                                        -- Replies are stored in messageboard_tbl referring back to the original messageid
                                        or exists (select 'x' from messageboard_tbl m 
                                                   where exists (select 'x' from messageboard_tbl m0 
                                                                 where objecttype = 1 and exists (select 'x' from dbo.users usr 
                                                                                                  where usr.user_id = m0.objectid and m0.objecttype in (1)))
                                                   and m.objecttype = 3 and m.messageid = t.messageid)	
                                        -- Defect: 69845 -End
                                        ) and " + TimestampFilterClause.Generate("t");
        }
    }
}
