/*
 * Appends WHERE clauses to a caller's SELECT so that permission rows are limited to those
 * reachable from chosen folders, content items or users, each ANDed with the shared timestamp
 * clause on alias t. Every method asks EWSCompatibilityHelper.IsCompatible about
 * IntelligenceRelatedContentRule for Version.SiteVersion. The true branch reads the *_tracking
 * tables, and the other branch reads the base tables, mostly correlating on alias c while the
 * timestamp clause stays on t. The selectStatement must therefore define whichever aliases the
 * chosen branch names. It must also end where a WHERE clause can start, because each method writes
 * its own.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class PermissionsTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder,
        IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder
    {

        /// <summary>
        /// Adds no state; siteVersion goes straight to the BaseTableQueryBuilder constructor.
        /// </summary>
        public PermissionsTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// A row qualifies when its content item (matched on id and language) sits in a listed
        /// folder, or when its own folder_id is listed; the OR is wrapped in parentheses so the
        /// trailing timestamp AND applies to both tests, and folderIdFilter is inserted twice, so
        /// "3,8" appears in both IN lists.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                // True branch: both tests read content_tracking and content_folder_tbl_tracking
                // and correlate on t.content_id, t.content_language and t.folder_id.
                return selectStatement + $@" where 
                                            -- Check for CONTENT permissions
                                            (exists 	(select 'x' from content_tracking con
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id
                                                     where con.content_id = t.content_id and 
                                                           con.content_language = t.content_language and
                                                           cf.folder_id in ({folderIdFilter})
                                                    )	
                                            OR EXISTS
                                            -- Check for FOLDER permissions
                                                    (
                                                        select 'x' from content_folder_tbl_tracking cf
                                                        where cf.folder_id = t.folder_id and
                                                              cf.folder_id in ({folderIdFilter})
                                                    ))
                                                and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Same two tests against content and content_folder_tbl, correlated on the c
                // columns; only the trailing timestamp clause refers to t.
                return selectStatement + $@" where 
                                            -- Check for CONTENT permissions
                                            (exists 	(select 'x' from content con
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id
                                                     where con.content_id = c.content_id and 
                                                           con.content_language = c.content_language and			
                                                           cf.folder_id in ({folderIdFilter})
                                                    )	
                                            OR EXISTS
                                            -- Check for FOLDER permissions
                                                    (
                                                        select 'x' from content_folder_tbl cf
                                                        where cf.folder_id = c.folder_id and
                                                              cf.folder_id in ({folderIdFilter})
                                                    ))
                                                and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Builds two tests from the content filter: rows whose folder holds at least one matching
        /// content item, and rows whose own content matches the filter on alias c;
        /// template.GetIdAndLangClause() is called once for each place the filter is used.
        /// </summary>
        [ImplementedFor("8.6+_Packages_ForJalvavia")]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                // True branch: the two tests become two SELECTs joined by UNION, so
                // selectStatement appears twice and each half carries its own timestamp clause;
                // UNION also drops duplicate rows that pass both tests. The folder test puts the
                // content filter into the ON clause of the content_tracking join.
                return selectStatement + @" where 
                                            /* Check for FOLDER permissions from CONTENT */
                                            exists 	(select 'x' from content_folder_tbl_tracking cf 
                                                        inner join content_tracking con on con.folder_id = cf.folder_id and
                                                                                  " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        where cf.folder_id = t.folder_id
                                                    )
                                            and
                                        " + TimestampFilterClause.Generate("t") + @"
                       union 
                    " + selectStatement + @" where 
                                            /* Check for CONTENT permissions */
                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", template.GetIdAndLangClause()) + @" and
                                            " + TimestampFilterClause.Generate("t");

            }
            else
            {
                // Other branch: a single SELECT whose WHERE ORs the folder test and the content
                // test inside parentheses, so one timestamp clause covers both; the subquery reads
                // content and content_folder_tbl and correlates on c.folder_id.
                return selectStatement + @" where (
                                            /* Check for FOLDER permissions from CONTENT */
                                            exists 	(select 'x' from content_folder_tbl cf 
                                                        inner join content con on con.folder_id = cf.folder_id and
                                                                                  " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        where cf.folder_id = c.folder_id
                                                    )
                                            OR
                                            /* Check for CONTENT permissions */
                                            " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", template.GetIdAndLangClause()) + @") and
                                        " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Keeps rows whose user_id still exists in the users table (users_tracking on t when
        /// compatible, users on c otherwise); there is no id list, so any row with an existing user
        /// passes, subject only to the timestamp clause.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from users_tracking usr
                                                      where usr.user_id = t.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from users usr
                                                      where usr.user_id = c.user_id)
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// A row passes when its usergroup has at least one member listed in userIdFilter, or when
        /// its own user_id is listed. With "12", a row for group G is kept if user 12 belongs to G
        /// through user_to_group_tbl, and a row with user_id 12 is kept directly. userIdFilter is
        /// inserted into both tests.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                // True branch: usergroups_tracking, user_to_group_tbl_tracking and users_tracking,
                // correlated on t.usergroup_id and t.user_id.
                return selectStatement + $@" where (exists (select 'x' from usergroups_tracking ug
                                                        inner join user_to_group_tbl_tracking utg on ug.usergroup_id = utg.usergroup_id
                                                        inner join users_tracking usr on usr.user_id = utg.user_id
                                                        where t.usergroup_id = ug.usergroup_id and
                                                        usr.user_id in ({userIdFilter}) 
                                                     )
                                        or exists (select 'x' from users_tracking usr
                                                   where usr.user_id = t.user_id and
                                                   usr.user_id in ({userIdFilter}) 
                                                  ))
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Other branch: the same two tests on usergroups, user_to_group_tbl and users,
                // correlated on c.usergroup_id and c.user_id.
                return selectStatement + $@" where (exists (select 'x' from usergroups ug
                                                        inner join user_to_group_tbl utg on ug.usergroup_id = utg.usergroup_id
                                                        inner join users usr on usr.user_id = utg.user_id
                                                        where c.usergroup_id = ug.usergroup_id and
                                                        usr.user_id in ({userIdFilter}) 
                                                     )
                                        or exists (select 'x' from users usr
                                                   where usr.user_id = c.user_id and
                                                   usr.user_id in ({userIdFilter}) 
                                                  ))
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
