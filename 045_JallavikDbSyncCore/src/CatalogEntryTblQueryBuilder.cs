/*
 * Builds WHERE clauses that pick catalog entry rows (alias t, key entry_id) to sync, and appends
 * them to a caller-supplied select statement. Every method checks the site version to choose plain
 * or _tracking tables. The folder and content queries test the entry's own content row, the one
 * whose content_id equals entry_id. The users and groups queries go through the entry's
 * subscription rows and their member and author groups. A timestamp clause on t is always ANDed
 * last.
 */
using System;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class CatalogEntryTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
        /// <summary>
        /// Passes the site version to the base class, where it is read back as Version.
        /// </summary>
        public CatalogEntryTblQueryBuilder(FileSync.Common.VersionDetail siteVersion) : base(siteVersion)
        {}

        /// <summary>
        /// folderIdFilter is pasted unchanged into an SQL in list, so it must already be a
        /// formatted id list.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var contentTableName = isTracking ? "content_tracking" : "content";
            var folderTableName = isTracking ? "content_folder_tbl_tracking" : "content_folder_tbl";

            // There is only one level here: the entry's content row itself must sit in a listed
            // folder.
            var query = selectStatement + $@" where exists (select 'x' from {contentTableName} con 
                                                        inner join {folderTableName} cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in ({folderIdFilter})
                                                        where con.content_id = t.entry_id
                                                     )				
                                        and {TimestampFilterClause.Generate("t")}";

            return query;
        }

        /// <summary>
        /// The entry's content row must pass the ContentSyncFilter clause for alias con, built from
        /// the template's id-and-language clause, with the other three arguments passed as null.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var contentTableName = isTracking ? "content_tracking" : "content";

            // The returned string is the select statement followed directly by this clause; no
            // space is added between them.
            var query = selectStatement + $@"where exists (select 'x' from {contentTableName} con where con.content_id = t.entry_id and							
                                                     {BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null)}
                                                    )				
                                       and {TimestampFilterClause.Generate("t")}";
            return query;
        }

        /// <summary>
        /// Walks from the entry's subscriptions through their groups and group membership to users,
        /// so an entry is picked when any listed user is in a member or author group of one of its
        /// subscriptions.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var catalogEntryMemberSubscriptionTableName = isTracking ? "catalog_entry_member_subscription_tbl_tracking" : "catalog_entry_member_subscription_tbl";
            var userGroupsTableName = isTracking ? "usergroups_tracking" : "usergroups";
            var userToGroupTableName = isTracking ? "user_to_group_tbl_tracking" : "user_to_group_tbl";
            var usersTableName = isTracking ? "users_tracking" : "users";

            // The group join matches on or, so each subscription links to both its member group
            // and its author group. For example, with userIdFilter 20, an entry qualifies if user
            // 20 belongs to either group of any of its subscriptions.
            var query = selectStatement + $@" where exists (select 'x' from {catalogEntryMemberSubscriptionTableName} cems
                                                        inner join {userGroupsTableName} ug on ug.usergroup_id = cems.membergroup_id or ug.usergroup_id = cems.authorgroup_id
                                                        inner join {userToGroupTableName} utg on utg.usergroup_id = ug.usergroup_id
                                                        inner join {usersTableName} usr on usr.user_id = utg.user_id
                                                        where cems.entryId = t.entry_id and
                                                        usr.user_id in ({userIdFilter}) 
                                                     )  
                                        and {TimestampFilterClause.Generate("t")}";

            return query;
        }

        /// <summary>
        /// Like the users query without the membership tables: the group ids are compared directly
        /// against the subscription's joined groups.
        /// </summary>
        public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            var isTracking = FileSync.Common.EWSCompatibilityHelper.IsCompatible(FileSync.Common.EWSFunctionality.DbSyncTracking, Version.SiteVersion);
            var catalogEntryMemberSubscriptionTableName = isTracking ? "catalog_entry_member_subscription_tbl_tracking" : "catalog_entry_member_subscription_tbl";
            var userGroupsTableName = isTracking ? "usergroups_tracking" : "usergroups";

            // With groupIdFilter 4, an entry qualifies if any of its subscriptions has 4 as its
            // member group or its author group.
            var query = selectStatement + $@" where exists (select 'x' from {catalogEntryMemberSubscriptionTableName} cems
                                                        inner join {userGroupsTableName} ug on ug.usergroup_id = cems.membergroup_id or ug.usergroup_id = cems.authorgroup_id
                                                        where cems.entryId = t.entry_id and
                                                        ug.usergroup_id in ({groupIdFilter}) 
                                                     )  
                                        and {TimestampFilterClause.Generate("t")}";

            return query;
        }
    }
}
