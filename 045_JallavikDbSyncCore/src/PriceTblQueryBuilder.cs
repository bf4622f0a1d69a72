/*
 * Builds SQL that narrows a price table, aliased t in the caller's select, to the rows a folder
 * sync or a content sync needs. Both methods append a where exists chain that walks from the price
 * through entry_price_tbl to catalog entries and then to content, and both end with the shared
 * timestamp clause for t. On each call, the site version held by the base class picks between the
 * *_tracking tables and the plain tables. The two branches differ only in table names.
 */
namespace Jallavik.DbSync.Core
{
	using System;
	using Jallavik.FileSync.Common;

	// FOLDER > CONTENT > PRICE
	[QueryBuilderClass]
	[Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class PriceTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
		/// <summary>
		/// Hands the version to BaseTableQueryBuilder. Both methods read this.Version.SiteVersion
		/// from it every time they build a query, so the table choice follows that value.
		/// </summary>
		public PriceTblQueryBuilder(VersionDetail siteVersion) : base(siteVersion) { }
        
		/// <summary>
		/// selectStatement must select from the price table as alias t and must carry no where
		/// clause, because this method appends its own. folderIdFilter goes as-is between the
		/// parentheses of an IN list, so it must be a non-empty, comma-separated list of ids
		/// already in SQL form, such as 12,15.
		/// </summary>
		public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter) 
		{
            // A site compatible with VER820 gets the *_tracking tables. Any other version gets the
            // plain tables with the same columns and joins.
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // A price row is kept when some entry it prices is a catalog entry whose content
                // sits in a listed folder. Example: price 7 is priced on entry 40, content 40 is
                // in folder 12, and the filter is 12,15. Every exists level finds a row, so price
                // 7 is returned if the timestamp clause also holds.
                return selectStatement + @" where exists (select 'x' from entry_price_tbl_tracking ep
                                                        where ep.PriceId = t.PriceId and exists
                                                            (select 'x' from catalog_entry_tbl_tracking ce 
                                                                where ce.entry_id = ep.entryid and exists
                                                                    (select 'x' from content_tracking con 
                                                                        inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and 
                                                                                                            cf.folder_id in (" + folderIdFilter + @") 
                                                                        where ce.entry_id = con.content_id
                                                                    )
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from entry_price_tbl ep
                                                        where ep.PriceId = t.PriceId and exists
                                                            (select 'x' from catalog_entry_tbl ce 
                                                                where ce.entry_id = ep.entryid and exists
                                                                    (select 'x' from content con 
                                                                        inner join content_folder_tbl cf on cf.folder_id = con.folder_id and 
                                                                                                            cf.folder_id in (" + folderIdFilter + @") 
                                                                        where ce.entry_id = con.content_id
                                                                    )
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t") + @"";
            }
		}

		/// <summary>
		/// Uses the same chain as the folder query, but the innermost level tests content against
		/// ContentSyncFilter instead of a folder list. The template's id and language clause is
		/// passed with alias con and the column names content_id and content_language, so the
		/// filter applies to the content row matched to the catalog entry.
		/// </summary>
		public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template) 
		{
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.VER820, this.Version.SiteVersion))
            {
                // Content is matched to the catalog entry by id alone. Language only enters
                // through the generated filter.
                return selectStatement + @" where exists (select 'x' from entry_price_tbl_tracking ep
                                                        where ep.PriceId = t.PriceId and exists
                                                        (select 'x' from catalog_entry_tbl_tracking ce where ce.entry_id = ep.entryid and exists
                                                            (select 'x' from content_tracking con where ce.entry_id = con.content_id and 
                                                                " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), "content_id", "content_language") + @"
                                                            )
                                                        )
                                                      )
                                        and " + TimestampFilterClause.Generate("t") + @"";
			}
			else
			{
				return selectStatement + @" where exists (select 'x' from entry_price_tbl ep
                                                        where ep.PriceId = t.PriceId and exists
                                                        (select 'x' from catalog_entry_tbl ce where ce.entry_id = ep.entryid and exists
                                                            (select 'x' from content con where ce.entry_id = con.content_id and 
                                                                " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), "content_id", "content_language") + @"
                                                            )
                                                        )
                                                      )
                                        and " + TimestampFilterClause.Generate("t") + @"";
			}
        }
    }
}
