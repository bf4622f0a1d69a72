/*
 * Appends filter text to a caller's select statement to choose index configuration rows, which are
 * linked to content through xml_config_id. Folder sync keeps configurations used by content in the
 * listed folders. Content sync keeps configurations whose xml collection exists and is used by
 * content passing the content sync filter. Both methods end with the timestamp condition for alias
 * t.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia), QueryBuilderClass]
    public class IndexConfigQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public IndexConfigQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// Both branches of the compatibility test produce identical text against the plain content
        /// table. An xml config is kept if any content item in the listed folders refers to it; the
        /// folder list is pasted verbatim into "con.folder_id in (...)".
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content con where con.xml_config_id = c.xml_config_id and con.folder_id in (" + folderIdFilter + @")) 
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from content con where con.xml_config_id = c.xml_config_id and con.folder_id in (" + folderIdFilter + @")) 
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Applies two nested tests: an xml collection whose id equals the row's xml_config_id must
        /// exist, and some content row with that xml_config_id must pass the filter generated for
        /// alias con. A configuration no content uses is therefore never selected.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                // In the tracking form only the collection lookup uses
                // Xml_Collection_Tbl_tracking; content is still read from the content table.
                return selectStatement + @" where exists (select 'x' from Xml_Collection_Tbl_tracking x where t.xml_config_id = x.xml_collection_id and exists 
                                                        
                                                            (select 'x' from content con WHERE con.xml_config_id = t.xml_config_id and 
                                                             " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @"
                                                            )
                                                        
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Plain form looks the collection up in Xml_Collection_Tbl with the same inner
                // content test.
                return selectStatement + @" where exists (select 'x' from Xml_Collection_Tbl x where c.xml_config_id = x.xml_collection_id and exists 
                                                        
                                                            (select 'x' from content con WHERE con.xml_config_id = t.xml_config_id and 
                                                             " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @"
                                                            )
                                                        
                                                    )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
