/*
 * Restricts URL-alias character-replacement rows through their alias configuration. Each row's
 * urlaliasconfigid is joined to the config table and then to alias mappings that point at the
 * requested folders or content. Both methods branch on the compatibility check: the true side
 * joins the *_tracking tables on t, and the other side joins the base tables on c. The timestamp
 * clause is always generated for t. Because inner joins are used, a row can appear once per
 * matching mapping unless selectStatement removes duplicates.
 */
using System;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
    [QueryBuilderClass]
    public class UrlAliasCharReplaceQueryBuilder : BaseTableQueryBuilder, IFolderSyncQueryBuilder, IContentSyncQueryBuilder
    {
        /// <summary>
        /// Adds no state; siteVersion goes straight to the BaseTableQueryBuilder constructor.
        /// </summary>
        public UrlAliasCharReplaceQueryBuilder(VersionDetail siteVersion) : base(siteVersion)
        { }

        /// <summary>
        /// Only mappings with aliastypeid 2 whose nodeid is in folderIdFilter count; the folder
        /// test lives in the join, so the WHERE carries just the timestamp clause.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateFolderSyncQuery(string selectStatement, string folderIdFilter)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" inner join urlaliasconfig_tracking cfg on cfg.urlaliasconfigid = t.urlaliasconfigid 
                                        inner join urlaliasmapping_tracking map on map.urlaliasconfigid = cfg.urlaliasconfigid and 
                                                                          map.aliastypeid in (2) and
                                                                          map.nodeid in ({folderIdFilter})
                                        where " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" inner join urlaliasconfig cfg on cfg.urlaliasconfigid = c.urlaliasconfigid 
                                        inner join urlaliasmapping map on map.urlaliasconfigid = cfg.urlaliasconfigid and 
                                                                          map.aliastypeid in (2) and
                                                                          map.nodeid in ({folderIdFilter})
                                        where " + TimestampFilterClause.Generate("t");
            }
        }

        /// <summary>
        /// Mappings of types 1, 2 and 3 count, and the content filter tests the mapping's targetid
        /// and languageid. No WHERE keyword is written: the timestamp clause is ANDed onto the map
        /// join condition, which still restricts the result of an inner join.
        /// </summary>
        [CodeOrigin(CodeOriginAttribute.OriginVersion.PreJalvaviaIn86RTM)]
        public string GenerateContentSyncQuery(string selectStatement, ContentSyncFilterTemplate template)
        {
            if (EWSCompatibilityHelper.IsCompatible(EWSFunctionality.IntelligenceRelatedContentRule, Version.SiteVersion))
            {
                return selectStatement + $@" inner join urlaliasconfig_tracking cfg on cfg.urlaliasconfigid = t.urlaliasconfigid 
                                        inner join urlaliasmapping_tracking map on map.urlaliasconfigid = cfg.urlaliasconfigid and 
                                        map.aliastypeid in (1,2,3) and
                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("map", template.GetIdAndLangClause(), "targetid", "languageid") + @" 
                                        and " + TimestampFilterClause.Generate("t");
            }
            else
            {
                return selectStatement + $@" inner join urlaliasconfig cfg on cfg.urlaliasconfigid = c.urlaliasconfigid 
                                        inner join urlaliasmapping map on map.urlaliasconfigid = cfg.urlaliasconfigid and 
                                        map.aliastypeid in (1,2,3) and
                                        " + BaseSyncFilter<ContentSyncFilter>.GetInstance().Generate("map", template.GetIdAndLangClause(), "targetid", "languageid") + @" 
                                        and " + TimestampFilterClause.Generate("t");
            }
        }
    }
}
