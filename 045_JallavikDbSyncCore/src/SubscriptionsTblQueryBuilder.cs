/*
 * Builds SQL that limits the subscriptions table, aliased t and keyed by id and content_language,
 * to subscriptions linked to the synced folders or to folders holding synced content. A
 * subscription is tied to a folder only through dynamic_data_tbl. The link needs a row whose
 * value_number equals the subscription id, in the same language, under definition id 1, with the
 * folder as its object_id. Both methods build that chain, add the timestamp clause for t, and pick
 * *_tracking or plain tables by the VER820 check on the site version.
 */
namespace Jallavik.DbSync.Core
{
	using System;
	using Jallavik.FileSync.Common;

	// FOLDER,CONTENT 
	[QueryBuilderClass]
	[Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class SubscriptionsTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
		/// <summary>
		/// The version is kept by the base class. Each Generate call reads this.Version.SiteVersion
		/// to choose table names.
		/// </summary>
		public SubscriptionsTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }
        
		/// <summary>
		/// folderIdFilter is placed as-is in IN (...) and must be a non-empty SQL list of folder
		/// ids. selectStatement must alias the subscriptions table as t and have no where clause.
		/// </summary>
		public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter) 
		{
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // Only dynamic data rows under definition 1 count, so rows under any other
                // definition never link a subscription to a folder. Example: subscription 5 in
                // language 1 has a definition-1 row with value_number 5, language 1 and object_id
                // 12, and the filter is 12. The t row with id 5 and language 1 is kept. The same
                // id in language 2 needs its own dynamic data row.
                return selectStatement + @" where exists
                                            (select 'x'
                                                from subscriptions_tbl_tracking sub
                                                inner join dynamic_data_tbl_tracking dynda
                                                    on dynda.value_number = sub.id and dynda.content_language = sub.content_language
                                                inner join dynamic_definition_tbl_tracking dyndef
                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1
                                                inner join content_folder_tbl_tracking cf
                                                    on cf.folder_id = dynda.object_id
                                                where 
                                                    cf.folder_id in (" + folderIdFilter + @")
                                                and sub.id = t.id and sub.content_language = t.content_language
                                            )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists
                                            (select 'x'
                                                from subscriptions_tbl sub
                                                inner join dynamic_data_tbl dynda
                                                    on dynda.value_number = sub.id and dynda.content_language = sub.content_language
                                                inner join dynamic_definition_tbl dyndef
                                                    On dyndef.id = dynda.definition_id and dyndef.id = 1
                                                inner join content_folder_tbl cf
                                                    on cf.folder_id = dynda.object_id
                                                where 
                                                    cf.folder_id in (" + folderIdFilter + @")
                                                and sub.id = t.id and sub.content_language = t.content_language
                                            )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }

        /// <summary>
        /// Extends the folder chain with content in the linked folder and applies the
        /// ContentSyncFilter clause to that content under alias con.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template) 
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // Content joins on folder_id only, so any content in the linked folder that passes
                // the filter qualifies, whatever its language. The subscription's own id and
                // language are still matched against t.
                return selectStatement + @" where exists
                                            (select 'x' from subscriptions_tbl_tracking sub
                                                inner join dynamic_data_tbl_tracking dynda
                                                    on dynda.value_number = sub.id and dynda.content_language = sub.content_language
                                                inner join dynamic_definition_tbl_tracking dyndef
                                                    on dyndef.id = dynda.definition_id and dyndef.id = 1
                                                inner join content_folder_tbl_tracking cf
                                                    on cf.folder_id = dynda.object_id
                                                inner join content_tracking con
                                                    on con.folder_id = cf.folder_id 
                                                where  
                                                    " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                    and sub.id = t.id and sub.content_language = t.content_language
                                            )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists
                                            (select 'x' from subscriptions_tbl sub
                                                inner join dynamic_data_tbl dynda
                                                    on dynda.value_number = sub.id and dynda.content_language = sub.content_language
                                                inner join dynamic_definition_tbl dyndef
                                                    on dyndef.id = dynda.definition_id and dyndef.id = 1
                                                inner join content_folder_tbl cf
                                                    on cf.folder_id = dynda.object_id
                                                inner join content con
                                                    on con.folder_id = cf.folder_id 
                                                where  
                                                    " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                    and sub.id = t.id and sub.content_language = t.content_language
                                            )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
        }
    }
}
