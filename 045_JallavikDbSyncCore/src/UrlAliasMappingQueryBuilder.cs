/*
 * Restricts URL-alias mapping rows with AliasTypeId 3 in two ways, each with the shared timestamp
 * clause on alias t added. One keeps rows whose targetid points at content in listed folders; the
 * other keeps rows whose target matches a content id filter. Both methods use alias t when the
 * compatibility check is true and alias c otherwise. The folder query joins content_tracking in
 * both branches and switches only between folder_id and sync_folder_id.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [QueryBuilderClass]
    public class UrlAliasMappingQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Adds no state; siteVersion goes straight to the BaseTableQueryBuilder constructor.
        /// </summary>
        public UrlAliasMappingQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// Joins content on targetid = content_id and Languageid = content_language, so with "7"
        /// only type-3 mappings whose content sits in folder 7 remain.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" join content_tracking c2 on t.targetid=c2.content_id and t.Languageid=c2.content_language
                                            where t.AliasTypeId = 3 and c2.folder_id in ({folderIdFilter}) 
                                            and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" join content_tracking c2 on c.targetid=c2.content_id and c.Languageid=c2.content_language
                                            where c.AliasTypeId = 3 and c2.sync_folder_id in ({folderIdFilter}) 
                                            and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Only template.GetIdClause() is used and only targetid is named, so the filter gets no
        /// language column, unlike the builders that pass GetIdAndLangClause with a language
        /// column.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                // True branch correlates on t.AliasTypeId and t.targetid; the other branch uses
                // the c columns with the timestamp clause still on t.
                return selectStatement + $@" where t.AliasTypeId = 3 and
                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("t", template.GetIdClause(), "targetid") + @" 
                                        and " + TimestampFilterClause.Generate("t");

            }
            else
            {
                return selectStatement + $@" where c.AliasTypeId = 3 and
                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("c", template.GetIdClause(), "targetid") + @" 
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
