/*
 * Builds SQL that limits tag statistics rows, aliased t and linked to tags by TagId, for four
 * kinds of sync: by folder, by content, by user group and by user. Folder and content queries
 * reach t through tag_tbl and tagged_object_tbl rows of object type 0. Those rows are checked
 * against content and its folder, or against ContentSyncFilter. Group and user queries look for
 * tagged objects of type 19 or 2 whose ObjectId is a listed group's community_group_id or a listed
 * user id. Every query ends with the timestamp clause for t, and the VER820 check on the site
 * version picks between *_tracking and plain table names.
 */
namespace Jallavik.DbSync.Core
{
	using System;
	using Jallavik.FileSync.Common;

	// FOLDER,CONTENT ,USERS, GROUPS
	[QueryBuilderClass]
	[Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class TagStatisticsTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
		/// <summary>
		/// The version is held by the base class. All four Generate methods read
		/// this.Version.SiteVersion from it on each call.
		/// </summary>
		public TagStatisticsTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }
        
		/// <summary>
		/// folderIdFilter is placed as-is into IN (...) and must be a non-empty SQL list of folder
		/// ids. selectStatement must alias the statistics table as t and carry no where clause.
		/// </summary>
		public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter) 
		{
            // When the site version is VER820-compatible, the tag, tagged-object, content and
            // folder tables are all read from their *_tracking copies.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // This join compares con.content_id with tgo.objectid and con.content_language with
                // tag.languageid, as TagTblQueryBuilder does; t is matched on its tagid column.
                return selectStatement + @"  where exists (select 'x' from tag_tbl_tracking tag
                                                           inner join tagged_object_tbl_tracking tgo on tag.id = tgo.tagid and 
                                                                                               tgo.objecttype = 0  /* APP RI w/objecttype */
                                                           where exists (select 'x' from content_tracking con 
                                                                            inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                                                cf.folder_id in (" + folderIdFilter + @")
                                                                            where con.content_id = tgo.objectid and 
                                                                                  con.content_language = tag.languageid
                                                                        )
                                                           and t.tagid = tag.id
                                                      )
                                         and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @"  where exists (select 'x' from tag_tbl tag
                                                           inner join tagged_object_tbl tgo on tag.id = tgo.tagid and 
                                                                                               tgo.objecttype = 0  /* APP RI w/objecttype */
                                                           where exists (select 'x' from content con 
                                                                            inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                                                cf.folder_id in (" + folderIdFilter + @")
                                                                            where con.content_id = tgo.objectid and 
                                                                                  con.content_language = tag.languageid
                                                                        )
                                                           and t.tagid = tag.id
                                                      )
                                         and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

		/// <summary>
		/// Filters tagged objects of type 0 directly, without joining content. ContentSyncFilter is
		/// given alias tgo, the column names objectid and languageid, and alias tag as a further
		/// argument. A t row is kept when its tag has at least one tagged object that passes.
		/// </summary>
		public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template) 
		{
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                return selectStatement + @"  where exists (select 'x' from tag_tbl_tracking tag
                                                        inner join tagged_object_tbl_tracking tgo on tag.id = tgo.tagid and 
                                                                                            tgo.objecttype = 0  /* APP RI w/objecttype */
                                                        where t.tagid = tag.id and  
                                                        " + ContentSyncFilter.GetInstance().Generate("tgo", template.GetIdAndLangClause(), "objectid", "languageid", "tag") + @" 
                                                      )
                                         and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @"  where exists (select 'x' from tag_tbl tag
                                                        inner join tagged_object_tbl tgo on tag.id = tgo.tagid and 
                                                                                            tgo.objecttype = 0  /* APP RI w/objecttype */
                                                        where t.tagid = tag.id and  
                                                        " + ContentSyncFilter.GetInstance().Generate("tgo", template.GetIdAndLangClause(), "objectid", "languageid", "tag") + @" 
                                                      )
                                         and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

		/// <summary>
		/// groupIdFilter is inserted as-is into IN (...) and must be a non-empty SQL list of
		/// usergroup ids.
		/// </summary>
		public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // The group match goes through usergroups: a tagged object of type 19 must carry
                // the community_group_id of a listed usergroup. Example: usergroup 3 has
                // community_group_id 40, and the filter is 3. A type-19 tagged object with
                // ObjectId 40 and TagId 9 keeps every statistics row with TagId 9.
                return selectStatement + @" where exists (select 'x' from tagged_object_tbl_Tracking	tot 
                                                        inner join usergroups_tracking usrg on tot.ObjectId =usrg.community_group_id 
                                                        WHERE tot.ObjectType = 19 and
                                                        usrg.usergroup_id in (" + groupIdFilter + @") and 
                                                        tot.TagId  = t.TagId 
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from tagged_object_tbl_Tracking	tot 
                                                        inner join usergroups usrg on tot.ObjectId =usrg.community_group_id 
                                                        WHERE tot.ObjectType = 19 and
                                                        usrg.usergroup_id in (" + groupIdFilter + @") and 
                                                        tot.TagId  = t.TagId 
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

		/// <summary>
		/// userIdFilter is inserted as-is into IN (...) and must be a non-empty SQL list of user
		/// ids.
		/// </summary>
		public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // The query needs a type-2 tagged object for a listed user with the same TagId.
                // The statistics row itself must also have ObjectType 2, so statistics rows of
                // other object types never pass this query even when their tag matches.
                return selectStatement + @" where exists (select 'x' from tagged_object_tbl_Tracking	tot 
                                                        inner join users_tracking usr on tot.ObjectId =usr.user_id  	
                                                        where tot.ObjectType = 2 and usr.user_id in (" + userIdFilter + @") and t.ObjectType = 2 and
                                                         tot.TagId  = t.TagId 
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from tagged_object_tbl_Tracking	tot 
                                                        inner join users usr on tot.ObjectId =usr.user_id  	
                                                        where tot.ObjectType = 2 and usr.user_id in (" + userIdFilter + @") and t.ObjectType = 2 and
                                                         tot.TagId  = t.TagId 
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
		}
    }
}
