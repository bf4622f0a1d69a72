/*
 * Appends filter SQL for rows of the tax-class table, aliased t. These rows are reached only
 * through catalog entries whose Tax_Class equals t.TaxClassid. Folder and content sync go from the
 * class to its catalog entries, then to the content row that shares the entry's entry_id. User
 * sync goes from the entries through member subscriptions, user groups and group membership to
 * users. Each method chooses tracking or base tables by the site version and joins the timestamp
 * predicate on t with and.
 */
#region Using Directives

using System;
using System.Data.SqlClient;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Data;

using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;
using Jallavik.Cms.Contracts;

#endregion Using Directives

namespace Jallavik.DbSync.Core
{
    /// <summary>
    /// A tax class qualifies as soon as one linked catalog entry matches. Because every test is an
    /// exists, the output stays at one row per class however many entries match.
    /// </summary>
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class TaxClassTblQueryBuilder : BaseTableQueryBuilder,
                                     IFolderSyncQueryBuilder, IContentSyncQueryBuilder,
                                     IUsersSyncQueryBuilder
    {
        public TaxClassTblQueryBuilder(VersionDetail siteVersion)
            : base(siteVersion)
        { }

        /// <summary>
        /// Folder sync nests two exists tests: first an entry with this tax class, then, for that
        /// entry, a content row whose folder is in folderIdFilter. The content match uses
        /// content_id only, not language, so any language version in a listed folder counts.
        /// folderIdFilter is spliced verbatim into in (...).
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + 
                      @" where exists (select 'x' from catalog_entry_tbl_tracking cet
                                                        WHERE cet.Tax_Class = t.TaxClassid and exists
                                                            (select 'x' from content_tracking con 
                                                                inner join content_folder_tbl_tracking cf on cf.folder_id = con.folder_id and
                                                                cf.folder_id in (" + folderIdFilter +
                @") 
                                                                where con.content_id = cet.entry_id
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table version of the same nested test.
                return selectStatement + 
                      @" where exists (select 'x' from catalog_entry_tbl cet
                                                        WHERE cet.Tax_Class = t.TaxClassid and exists
                                                            (select 'x' from content con 
                                                                inner join content_folder_tbl cf on cf.folder_id = con.folder_id and
                                                                cf.folder_id in (" + folderIdFilter +
                @") 
                                                                where con.content_id = cet.entry_id
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t"); 
            }
        }

        /// <summary>
        /// Content sync builds its clause with String.Format: {0} receives the ContentSyncFilter
        /// predicate for alias con and {1} the timestamp predicate on t. String.Format reads braces
        /// in the template as placeholders, so any literal brace added to this template must be
        /// doubled. Braces inside the two inserted arguments are not parsed.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + 
                       String.Format(@" where exists (select 'x' from catalog_entry_tbl_tracking cet
                                                                        WHERE cet.Tax_Class = t.TaxClassid and exists
                                                                        (select 'x' from content_tracking con where con.content_id = cet.entry_id and
                                                                         {0}
                                                                        )
                                                                    )
                                                       and {1}",
                                    ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null),
                                    TimestampFilterClause.Generate("t"));
            }
            else
            { 
                // Base-table variant with the same two placeholders.
                return selectStatement + 
                       String.Format(@" where exists (select 'x' from catalog_entry_tbl cet
                                                                        WHERE cet.Tax_Class = t.TaxClassid and exists
                                                                        (select 'x' from content con where con.content_id = cet.entry_id and
                                                                         {0}
                                                                        )
                                                                    )
                                                       and {1}",
                                    ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null),
                                    TimestampFilterClause.Generate("t")); 
            }
        }

        /// <summary>
        /// User sync walks from catalog entry to subscription (cems.entryId = entry_id), then to a
        /// user group that may be either the subscription's member group or its author group, then
        /// through group membership to users. The class is kept when any user reached this way is
        /// in userIdFilter. Because of the or in the group join, one subscription can reach users
        /// of both groups. userIdFilter is spliced verbatim.
        /// </summary>
        public string GenerateUsersSyncQuery(string selectStatement, string userIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Tracking, Version.SiteVersion))
            {
                return selectStatement + 
                      @" where exists (select 'x' from catalog_entry_tbl_tracking cat 
                                                        inner join catalog_entry_member_subscription_tbl_tracking cems on cems.entryId = cat.entry_id
                                                        inner join usergroups_tracking ug on ug.usergroup_id = cems.membergroup_id or ug.usergroup_id = cems.authorgroup_id
                                                        inner join user_to_group_tbl_tracking utg on utg.usergroup_id = ug.usergroup_id
                                                        inner join users_tracking usr on usr.user_id = utg.user_id
                                                        where cat.tax_class = t.TaxClassId and
                                                        usr.user_id in (" + userIdFilter +
                                                     @") 
                                                     )  
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            { 
                // Base-table version of the same join chain.
                return selectStatement + 
                      @" where exists (select 'x' from catalog_entry_tbl cat 
                                                        inner join catalog_entry_member_subscription_tbl cems on cems.entryId = cat.entry_id
                                                        inner join usergroups ug on ug.usergroup_id = cems.membergroup_id or ug.usergroup_id = cems.authorgroup_id
                                                        inner join user_to_group_tbl utg on utg.usergroup_id = ug.usergroup_id
                                                        inner join users usr on usr.user_id = utg.user_id
                                                        where cat.tax_class = t.TaxClassId and
                                                        usr.user_id in (" + userIdFilter +
                                                     @") 
                                                     )  
                                        and " + TimestampFilterClause.Generate("t"); 
            }
        }
    }
}
