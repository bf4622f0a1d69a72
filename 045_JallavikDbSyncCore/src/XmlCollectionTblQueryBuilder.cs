/*
 * Builds folder- and content-scope sync queries for XML collection rows. A collection is kept when
 * some content item refers to it through xml_config_id and falls within the requested scope. Both
 * methods append an exists clause to the caller's select and close it with the timestamp clause
 * for alias t. The Approval compatibility check picks a branch, but both branches read the plain
 * content table.
 */
using Jallavik.FileSync.Common;
using System;
using System.Linq;

namespace Jallavik.DbSync.Core
{
	[Serializable]
	[QueryBuilderClass]
	[CodeOrigin(CodeOriginAttribute.OriginVersion.Post86RTMForJalvavia)]
	public class XmlCollectionTblQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
	{
		public XmlCollectionTblQueryBuilder(VersionDetail siteVersion)
			:base(siteVersion)
		{

		}

        /// <summary>
        /// Folder membership is tested on content.folder_id directly, with no join to
        /// content_folder_tbl. For example, "2" keeps any collection used by content in folder 2.
        /// </summary>
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @" where exists (select 'x' from content con where t.xml_collection_id = con.xml_config_id and  
                                                                                                con.folder_id in (" + folderIdFilter + @")
                                                        )
                                        and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @" where exists (select 'x' from content con where c.xml_collection_id = con.xml_config_id and  
                                                                                                con.folder_id in (" + folderIdFilter + @")
                                                        )
                                        and " + TimestampFilterClause.Generate("t");
        }


        /// <summary>
        /// The content condition comes from ContentSyncFilter on alias con with the template's
        /// id-and-language clause, and it is tied to the collection through xml_config_id.
        /// </summary>
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
			if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.Approval, Version.SiteVersion))
            {
                return selectStatement + @"where exists (select 'x' from content con 
                                                     where t.xml_collection_id = con.xml_config_id and 
                                                         " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @"
                                                        )
                                       and " + TimestampFilterClause.Generate("t");
            }
            return selectStatement + @"where exists (select 'x' from content con 
                                                     where c.xml_collection_id = con.xml_config_id and 
                                                         " + ContentSyncFilter.GetInstance().Generate("con", template.GetIdAndLangClause(), null, null, null) + @"
                                                        )
                                       and " + TimestampFilterClause.Generate("t");
        }
    }
}
