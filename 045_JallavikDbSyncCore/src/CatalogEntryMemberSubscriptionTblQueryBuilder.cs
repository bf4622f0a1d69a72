/*
 * Builds WHERE clauses that pick catalog entry subscription rows to sync, and appends them to a
 * caller-supplied select statement. Each method checks the site version to choose plain or
 * _tracking tables and whether the row's columns are read from alias t or c. A row can qualify
 * through its entry, whose content must lie in given folders or pass the content filter, or
 * through its member or author group, checked for existence, for membership of given users, or
 * against a list of group ids. Every query ends with the timestamp clause for alias t.
 */
using System;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CatalogEntryMemberSubscriptionTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUserGeneratedContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
        /// <summary>
        /// The site version is kept by the base class and read back as Version in every method.
        /// </summary>
        public CatalogEntryMemberSubscriptionTblQueryBuilder(FileSync.Common.VersionDetail siteVersion) : base(siteVersion)
        {}

        /// <summary>
        /// folderIdFilter is inserted raw into an SQL in list and must already be a valid id list.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var catalogEntryTableName = isTracking ? "catalog_entry_tbl_tracking" : "catalog_entry_tbl";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var folderTableName = isTracking ? "content_folder_tbl_tracking" : "content_folder_tbl";
            // Decides which alias the subscription columns come from. The timestamp clause is
            // always built for alias t.
            var alias = isTracking ? "t" : "c";
            
            // Subscription rows name their entry in the column entryid. That entry's own content
            // row (content_id = entry_id) must sit in a listed folder.
            var query = selectStatement + $@" where exists (select 'x' from {catalogEntryTableName} ce 
                                                        where ce.entry_id = {alias}.entryid and exists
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
        /// Same entry-to-content chain as the folder query, but the content row must satisfy the
        /// ContentSyncFilter clause for alias con, built from the template's id-and-language
        /// clause.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var catalogEntryTableName = isTracking ? "catalog_entry_tbl_tracking" : "catalog_entry_tbl";
            var contentTableName = isTracking ? "content_tracking" : "content";
            var alias = isTracking ? "t" : "c";
            
            // The returned string is the select statement followed directly by this clause; no
            // space is added between them.
            var query = selectStatement + $@"where exists (select 'x' from {catalogEntryTableName} ce 
                                                        where ce.entry_id = {alias}.entryid and exists
                                                        (select 'x' from {contentTableName} con 
                                                            where con.content_id = ce.entry_id and
                                                            {BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null)} 
                                                        )
                                                    )
                                       and {TimestampFilterClause.Generate("t")}";
            return query;
        }

        /// <summary>
        /// Takes no id list: a row qualifies when its member group or its author group exists in
        /// the user group table.
        /// </summary>
        public string GenerateUserGeneratedContentSyncQuery(string selectStatement)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var userGroupsTableName = isTracking ? "usergroups_tracking" : "usergroups";
            var alias = isTracking ? "t" : "c";

            // One matching group is enough, because the two group columns are joined by or.
            var query = selectStatement + $@"where exists (select 'x' from {userGroupsTableName} ug 
                                                     where ug.usergroup_id = {alias}.membergroup_id or ug.usergroup_id = {alias}.authorgroup_id)
                                       and  {TimestampFilterClause.Generate("t")}";
            return query;

        }

        /// <summary>
        /// The member group and author group comparisons are grouped, so the user id list limits
        /// both branches.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var usergroupTableName = isTracking ? "usergroups_tracking" : "usergroups";
            var userToGroupTableName = isTracking ? "user_to_group_tbl_tracking" : "user_to_group_tbl";
            var usersTableName = isTracking ? "users_tracking" : "users";
            var alias = isTracking ? "t" : "c";

            // The chain goes from group to user-to-group link to user, so a row passes when a
            // listed user belongs to its member or author group. For example, with userIdFilter
            // 12, a row whose author group contains user 12 qualifies even if its member group
            // does not.
            var query = selectStatement + $@" where exists (select 'x' from {usergroupTableName} ug 
                                                      inner join {userToGroupTableName} utg on utg.usergroup_id = ug.usergroup_id
                                                      inner join {usersTableName} usr on usr.user_id = utg.user_id
                                                      where (ug.usergroup_id = {alias}.membergroup_id or ug.usergroup_id = {alias}.authorgroup_id) and
                                                      usr.user_id in ({userIdFilter}) 
                                                     )
                                        and {TimestampFilterClause.Generate("t")}";
            return query;
        }

        /// <summary>
        /// The same grouping applies here: the group id list limits both the member group and
        /// author group comparisons.
        /// </summary>
        public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            // No user tables are involved; the group ids are compared directly with the row's two
            // group columns.
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var usergroupTableName = isTracking ? "usergroups_tracking" : "usergroups";
            var alias = isTracking ? "t" : "c";

            // For example, with groupIdFilter 3, 9, a row with member group 9 and author group 5
            // qualifies.
            var query = selectStatement + $@" where exists (select 'x' from {usergroupTableName} ug 
                                                      where (ug.usergroup_id = {alias}.membergroup_id or ug.usergroup_id = {alias}.authorgroup_id) and
                                                      ug.usergroup_id in ({groupIdFilter}) 
                                                     )
                                        and  {TimestampFilterClause.Generate("t")}";
            return query;
        }
    }
}
