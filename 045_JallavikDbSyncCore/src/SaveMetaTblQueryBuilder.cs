/*
 * Builds SQL that limits a save table, aliased t, to rows whose saved content belongs to the
 * synced folders or matches the content sync filter. Each method appends one where exists over
 * save_tbl joined to content on both content_id and content_language, followed by the timestamp
 * clause for t. The VER820 check on the base class's site version chooses between *_tracking and
 * plain table names.
 */
namespace Jallavik.DbSync.Core
{
	using System;
	using Jallavik.FileSync.Common;

	// FOLDER + CONTENT
	[QueryBuilderClass]
	[Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class SaveMetaTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
		/// <summary>
		/// The version goes to the base class, where this.Version.SiteVersion is read each time a
		/// query is built.
		/// </summary>
		public SaveMetaTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }
        
		/// <summary>
		/// folderIdFilter is pasted as-is into IN (...), so it must be a non-empty SQL list of
		/// folder ids. selectStatement must alias the save table as t and have no where clause.
		/// </summary>
		public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter) 
		{
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // A save row qualifies when its save_id matches a saved record whose content, in
                // the same language, lives in a listed folder. Joining on content_language as well
                // as content_id ties each save to the one language version of the content it was
                // made for.
                return selectStatement + @" where exists (select 'x' from save_tbl_tracking sv 
                                                        inner join content_tracking con on sv.content_id = con.content_id and 
                                                                                  sv.content_language = con.content_language
                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where sv.save_id = t.save_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from save_tbl sv 
                                                        inner join content con on sv.content_id = con.content_id and 
                                                                                  sv.content_language = con.content_language
                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                                            cf.folder_id in (" + folderIdFilter + @")
                                                        where sv.save_id = t.save_id
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
		}

		/// <summary>
		/// Uses the same save-to-content join as the folder query, with the folder list replaced by
		/// the ContentSyncFilter clause built from the template and applied to alias con. The
		/// two-argument Generate call leaves the column names to ContentSyncFilter.
		/// </summary>
		public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template) 
		{
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // A save row passes when at least one joined content row, matched on both id and
                // language, satisfies the generated filter.
                return selectStatement + @" where exists (select 'x' from save_tbl sv 
                                                        inner join content_tracking con on sv.content_id = con.content_id and 
                                                                   sv.content_language = con.content_language 
                                                        where sv.save_id = t.save_id and 
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                    )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from save_tbl sv 
                                                        inner join content con on sv.content_id = con.content_id and 
                                                                   sv.content_language = con.content_language 
                                                        where sv.save_id = t.save_id and 
                                                        " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                    )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }
    }
}
