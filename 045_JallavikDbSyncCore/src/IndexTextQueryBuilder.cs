/*
 * Appends filter text to a caller's select statement to choose index text rows. These rows are
 * linked to content indirectly, through index_config_id to an index configuration and from its
 * xml_config_id to content. The folder and content sync methods walk that chain inside nested
 * exists subqueries. Each method picks tracking or plain tables from the same site-version
 * compatibility check and ends with the timestamp condition for alias t.
 */
using System;

using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable, QueryBuilderClass, CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
    public class IndexTextQueryBuilder: BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        public IndexTextQueryBuilder(VersionDetail siteVersion): base(siteVersion)
        { }

        /// <summary>
        /// Follows index_config_id to index_config, then that configuration's xml_config_id to
        /// content in the listed folders. A row with index_config_id 7 is kept only if
        /// configuration 7 exists and some content in those folders uses its xml_config_id. Both
        /// branches read index_config and content.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from index_config ic where ic.id = t.index_config_id and exists 
                                                            (select 'x' from content con where con.xml_config_id = ic.xml_config_id
                                                               and con.folder_id in (" + folderIdFilter + @")
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + @" where exists (select 'x' from index_config ic where ic.id = c.index_config_id and exists 
                                                            (select 'x' from content con where con.xml_config_id = ic.xml_config_id
                                                               and con.folder_id in (" + folderIdFilter + @")
                                                            )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Walks a three-level chain. For example, index_config_id 7 leads to configuration 7 with
        /// xml_config_id 3, and xml collection 3 must exist. Some content with xml_config_id 3 must
        /// then pass the content sync filter. If any link in the chain is missing, the row is
        /// dropped.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.SyncServicesEng41985, Version.SiteVersion))
            {
                // Tracking form reads the configuration and the collection from tracking tables,
                // while content is still read from the content table.
                return selectStatement + @" where exists (select 'x' from index_config_tracking ic 
                                                      where ic.id = t.index_config_id and exists 
                                                        (select 'x' from xml_collection_tbl_tracking x 
                                                         where x.xml_collection_id = ic.xml_config_id and exists 
                                                            (select 'x' from content con 
                                                                 where x.xml_collection_id = con.xml_config_id and 
                                                                 " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                            )
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                // Plain form walks the same chain through index_config, xml_collection_tbl and
                // content.
                return selectStatement + @" where exists (select 'x' from index_config ic 
                                                      where ic.id = t.index_config_id and exists 
                                                        (select 'x' from xml_collection_tbl x 
                                                         where x.xml_collection_id = ic.xml_config_id and exists 
                                                            (select 'x' from content con 
                                                                 where x.xml_collection_id = con.xml_config_id and 
                                                                 " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause()) + @" 
                                                            )
                                                        )
                                                     )
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
