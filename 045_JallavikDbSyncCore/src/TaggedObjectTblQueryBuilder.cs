/*
 * Filters tagged-object rows by folder, content filter, user list or group list, each ANDed with
 * the shared timestamp clause on alias t. Each method pairs the row's object id with one table
 * according to a fixed object type number. Type 0 pairs with a content folder_id, type 2 with
 * users.user_id, and type 19 with usergroups.community_group_id. The folder and content methods
 * switch both tables and correlation alias (t or c) on the compatibility check. The user and group
 * methods switch only the tables and keep t.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class TaggedObjectTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder,
        IContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
        /// <summary>
        /// Adds no state; siteVersion goes straight to the BaseTableQueryBuilder constructor.
        /// </summary>
        public TaggedObjectTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// A row passes only when its object type is 0 and its objectid equals the folder of some
        /// content item whose folder is in folderIdFilter; with "3", a type-0 row with objectid 3
        /// is kept if folder 3 has a folder row and holds at least one content item.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                // True branch: content_tracking joined to content_folder_tbl_tracking, correlated
                // on t.objecttype and t.objectid.
                return selectStatement + $@" where exists (select 'x' from content_tracking con 
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in ({folderIdFilter})
                                                        and t.objecttype = 0
                                                        and con.folder_id = t.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Other branch: content joined to content_folder_tbl, correlated on c.objecttype
                // and c.objectid.
                return selectStatement + $@" where exists (select 'x' from content con 
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in ({folderIdFilter})
                                                        and c.objecttype = 0
                                                        and con.folder_id = c.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Type-0 rows pass when some content item matching the filter on alias con lives in the
        /// folder given by objectid; rows with any other object type are excluded.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" where exists (select 'x' from content_tracking con where
                                                         " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                         and t.objecttype = 0
                                                         and con.folder_id = t.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" where exists (select 'x' from content con where
                                                         " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                         and c.objecttype = 0
                                                         and con.folder_id = c.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Type-19 rows pass when ObjectId equals the community_group_id of a usergroup listed in
        /// groupIdFilter, so the list holds usergroup ids, not the stored object ids. For example,
        /// "5" with usergroup 5 whose community_group_id is 40 keeps rows with ObjectId 40.
        /// </summary>
        public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" where exists (select 'x' from usergroups_tracking usrg  
                                                        WHERE t.ObjectId = usrg.community_group_id and t.ObjectType = 19 and
                                                        usrg.usergroup_id in ({groupIdFilter}) 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" where exists (select 'x' from usergroups usrg  
                                                        WHERE t.ObjectId = usrg.community_group_id and t.ObjectType = 19 and
                                                        usrg.usergroup_id in ({groupIdFilter}) 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Type-2 rows pass when ObjectId is a user_id that exists in the users table
        /// (users_tracking when compatible) and is listed in userIdFilter; both branches correlate
        /// on t.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" where exists (select 'x' from users_tracking usr  
                                                        WHERE t.ObjectId = usr.user_id and t.ObjectType = 2 and
                                                        usr.user_id in ({userIdFilter}) 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" where exists (select 'x' from users usr  
                                                        WHERE t.ObjectId = usr.user_id and t.ObjectType = 2 and
                                                        usr.user_id in ({userIdFilter}) 
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
