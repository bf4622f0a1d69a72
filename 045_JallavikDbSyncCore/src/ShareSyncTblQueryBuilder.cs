/*
 * Builds SQL that limits a table keyed by folder_id, aliased t, to rows for the synced folders or
 * for folders holding synced content. The folder query checks t.folder_id against the folder list.
 * The content query requires the folder to contain at least one content row that passes
 * ContentSyncFilter. Both add the timestamp clause for t, and the VER820 check on the site version
 * picks *_tracking or plain tables.
 */
namespace Jallavik.DbSync.Core
{
	using System;
	using Jallavik.FileSync.Common;

	// FOLDER + CONTENT
	[QueryBuilderClass]
	[Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class ShareSyncTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
		/// <summary>
		/// The version is stored by the base class and read through this.Version.SiteVersion each
		/// time a query is built.
		/// </summary>
		public ShareSyncTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }
        
		/// <summary>
		/// folderIdFilter is inserted as-is into IN (...) and must be a non-empty SQL list of ids.
		/// selectStatement must alias the target table as t.
		/// </summary>
		public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter) 
		{
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // The exists also requires the folder to be present in the folder table. A row for
                // folder 12 passes only if folder 12 is both listed and found there.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                         where cf.folder_id = t.folder_id and
                                                               cf.folder_id in (" + folderIdFilter + @")
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                         where cf.folder_id = t.folder_id and
                                                               cf.folder_id in (" + folderIdFilter + @")
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
		}

		/// <summary>
		/// No folder list is used here. The template alone decides which folders qualify, through
		/// the content they hold.
		/// </summary>
		public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template) 
		{
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // The filter sits in the join's on clause. With an inner join this works the same
                // as a where, so one matching content item in the folder is enough to keep the
                // row.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        inner join content_tracking con on cf.folder_id = con.folder_id and
                                                                                  " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        where cf.folder_id = t.folder_id
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        inner join content con on cf.folder_id = con.folder_id and
                                                                                  " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        where cf.folder_id = t.folder_id
                                                     ) 
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }
    }
}
