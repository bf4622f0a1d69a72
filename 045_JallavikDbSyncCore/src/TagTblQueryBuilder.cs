/*
 * Builds SQL that limits the tag table, aliased t and keyed by id, for folder, content, user group
 * and user sync. The folder query keeps a tag whose type-0 tagged objects point at content in a
 * listed folder in the tag's language. The content query keeps a tag whose type-0 tagged objects
 * pass ContentSyncFilter. Group and user queries keep a tag attached to a listed group's community
 * group as object type 19, or to a listed user as object type 2. Each query adds the timestamp
 * clause for t, and the VER820 check on the site version chooses between *_tracking and plain
 * table names.
 */
namespace Jallavik.DbSync.Core
{
	using System;
	using Jallavik.FileSync.Common;

	// FOLDER,CONTENT ,USERS, GROUPS
	[QueryBuilderClass]
	[Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class TagTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder, IUsersSyncQueryBuilder, IGroupsSyncQueryBuilder
    {
		/// <summary>
		/// The version is stored by the base class and read through this.Version.SiteVersion
		/// whenever a query is built.
		/// </summary>
		public TagTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }
        
		/// <summary>
		/// folderIdFilter is inserted as-is into IN (...) and must be a non-empty SQL list of
		/// folder ids. selectStatement must alias the tag table as t and have no where clause.
		/// </summary>
		public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter) 
		{
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // The tag's languageid must equal the content's language, so a tag in language 2
                // is not kept because of content in language 1, even if that content is in a
                // listed folder. Example: tag 9 in language 1 is tagged on content 40, whose
                // language-1 row is in folder 12. A filter of 12 keeps tag 9.
                return selectStatement + @" where exists (select 'x' from tag_tbl_tracking tag
                                                        inner join tagged_object_tbl_tracking tgo on tag.id = tgo.tagid and 
                                                                                            tgo.objecttype = 0  /* APP RI w/objecttype */
                                                        where t.id = tag.id and 
                                                        exists (select 'x' from content_tracking con
                                                                    inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                                                        cf.folder_id in (" + folderIdFilter + @")
                                                                    where con.content_id = tgo.objectid and
                                                                          tag.languageid =  con.content_language
                                                               )
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from tag_tbl tag
                                                        inner join tagged_object_tbl tgo on tag.id = tgo.tagid and 
                                                                                            tgo.objecttype = 0  /* APP RI w/objecttype */
                                                        where t.id = tag.id and 
                                                        exists (select 'x' from content con
                                                                    inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                                                        cf.folder_id in (" + folderIdFilter + @")
                                                                    where con.content_id = tgo.objectid and
                                                                          tag.languageid =  con.content_language
                                                               )
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

		/// <summary>
		/// Skips content and folders. ContentSyncFilter runs on the tagged-object row under alias
		/// tgo with the columns objectid and languageid, and receives alias tag as a further
		/// argument.
		/// </summary>
		public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template) 
		{
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from tag_tbl_tracking tag
                                                        inner join tagged_object_tbl_tracking tgo
                                                            on tag.id = tgo.tagid and tgo.objecttype = 0
                                                            where t.id = tag.id and  
                                                            " + ContentSyncFilter.GetInstance().Generate("tgo", template.GetIdAndLangClause(), "objectid", "languageid", "tag") + @" 
                                                      )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from tag_tbl tag
                                                        inner join tagged_object_tbl tgo
                                                            on tag.id = tgo.tagid and tgo.objecttype = 0
                                                            where t.id = tag.id and  
                                                            " + ContentSyncFilter.GetInstance().Generate("tgo", template.GetIdAndLangClause(), "objectid", "languageid", "tag") + @" 
                                                      )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

		/// <summary>
		/// groupIdFilter is placed as-is into IN (...) and must be a non-empty SQL list of
		/// usergroup ids.
		/// </summary>
		public string GenerateGroupsSyncQuery(string selectStatement, string groupIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // A tag is kept when a type-19 tagged object with the tag's id as TagId points at
                // the community_group_id of a listed usergroup. The tag's language plays no part.
                return selectStatement + @" where exists (select 'x' from tagged_object_tbl_Tracking	tot 
                                                        inner join usergroups_tracking usrg on tot.ObjectId =usrg.community_group_id 
                                                        WHERE tot.ObjectType = 19 and
                                                        usrg.usergroup_id in (" + groupIdFilter + @") and 
                                                        tot.TagId  = t.id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from tagged_object_tbl_Tracking	tot 
                                                        inner join usergroups usrg on tot.ObjectId =usrg.community_group_id 
                                                        WHERE tot.ObjectType = 19 and
                                                        usrg.usergroup_id in (" + groupIdFilter + @") and 
                                                        tot.TagId  = t.id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

		/// <summary>
		/// userIdFilter is placed as-is into IN (...) and must be a non-empty SQL list of user ids.
		/// </summary>
		public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // A tag is kept when a type-2 tagged object with the tag's id as TagId points at a
                // listed user. Unlike the tag statistics builder, this query requires no object
                // type of t itself.
                return selectStatement + @" where exists (select 'x' from tagged_object_tbl_Tracking	tot 
                                                        inner join users_tracking usr on tot.ObjectId =usr.user_id  	
                                                        where tot.ObjectType = 2 and usr.user_id in (" + userIdFilter + @") and 
                                                         tot.TagId  = t.id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from tagged_object_tbl_Tracking	tot 
                                                        inner join users usr on tot.ObjectId =usr.user_id  	
                                                        where tot.ObjectType = 2 and usr.user_id in (" + userIdFilter + @") and 
                                                         tot.TagId  = t.id 
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }
    }
}
