/*
 * Restricts URL-alias configuration rows to two cases, each with the shared timestamp clause on
 * alias t added. The first case is configs with UrlAliasConfigTypeId 2 whose sourceid is a listed
 * folder. The second is configs with a mapping whose target matches a content filter. Both methods
 * use alias t and urlaliasmapping_tracking when the compatibility check is true, and alias c and
 * urlaliasmapping otherwise.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [QueryBuilderClass]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    public class UrlAliasConfigQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Adds no state; siteVersion goes straight to the BaseTableQueryBuilder constructor.
        /// </summary>
        public UrlAliasConfigQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }
        /// <summary>
        /// With "5" the compatible branch yields " where t.UrlAliasConfigTypeId = 2 and t.sourceid
        /// in (5) and &lt;timestamp on t&gt;".
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" where t.UrlAliasConfigTypeId = 2 and t.sourceid in ({folderIdFilter}) and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" where c.UrlAliasConfigTypeId = 2 and c.sourceid in ({folderIdFilter}) and " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// The mapping type, content filter and timestamp tests all sit in the ON clause of the
        /// inner join with no WHERE, so a config with several matching mappings appears once per
        /// mapping.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" inner join urlaliasmapping_tracking map on map.urlaliasconfigid = t.urlaliasconfigid and 
                                        map.aliastypeid in (1,2,3) and
                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("map", template.GetIdAndLangClause(), "targetid", "languageid") + @" 
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" inner join urlaliasmapping map on map.urlaliasconfigid = c.urlaliasconfigid and 
                                        map.aliastypeid in (1,2,3) and
                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("map", template.GetIdAndLangClause(), "targetid", "languageid") + @" 
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
