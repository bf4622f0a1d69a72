/*
 * Builds SQL that limits a table of objects identified by objecttype and objectid, aliased t, to
 * rows of object type 1. The objectid of such a row must be a synced folder or a folder holding
 * synced content. Both methods append one where exists over the folder table plus the timestamp
 * clause for t. The VER820 check on the site version chooses *_tracking or plain tables.
 */
namespace Jallavik.DbSync.Core
{
	using System;	
	using Jallavik.FileSync.Common;

	// FOLDER + CONTENT
	[QueryBuilderClass]
	[Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class SyncResolveTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// The version goes to the base class, and this.Version.SiteVersion is read from it on
        /// every query build.
        /// </summary>
        public SyncResolveTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }

        /// <summary>
        /// folderIdFilter is inserted as-is into IN (...) and must be a non-empty SQL list of
        /// folder ids. selectStatement must alias the target table as t.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // Rows with any objecttype other than 1 never match, whatever their objectid. A
                // type-1 row with objectid 12 passes when 12 is in the list and exists in the
                // folder table.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                        and t.objecttype = 1
                                                        and cf.folder_id = t.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        where cf.folder_id in (" + folderIdFilter + @")
                                                        and t.objecttype = 1
                                                        and cf.folder_id = t.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

        /// <summary>
        /// Only folder rows can qualify here too. The template decides which folders count, through
        /// the content they hold.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // The filter and the t conditions all sit in the inner join's on clause, as there
                // is no where. The result is the same as filtering in a where: type-1 rows whose
                // folder holds at least one content item that passes ContentSyncFilter.
                return selectStatement + @" where exists (select 'x' from content_folder_tbl_tracking cf 
                                                        inner join content_tracking con on con.folder_id = cf.folder_id and
                                                                                  " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        and t.objecttype = 1
                                                        and cf.folder_id = t.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from content_folder_tbl cf 
                                                        inner join content con on con.folder_id = cf.folder_id and
                                                                                  " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                        and t.objecttype = 1
                                                        and cf.folder_id = t.objectid
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
		}
	}
}
