/*
 * Rebuilds alias rules when a template changes, choosing the rule type from the template's type.
 * User profile templates rebuild user rules, and community templates rebuild group rules. Each
 * case is also gated on global aliasing plus its own user or group flag. Matching rules are
 * fetched through the rule manager with a type filter, and each one is passed to a full rebuild.
 * Other template types do nothing.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Settings.UrlAliasing.Extensions;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Common;
    using Jallavik.Cms;
    using System;
    using System.Collections.Generic;

    public class TemplateAliasStrategy : TemplateStrategy
    {
        public override void OnAfterUpdateTemplate(TemplateData TemplateData, CmsEventArgs eventArgs)
        {
            EkRequestInformation requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            EkEnumeration.TemplateType templateType = TemplateData.Type;

            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(requestInformation);
            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(requestInformation);
            IAliasGenerator generator = ObjectFactory.GetAliasGenerator(requestInformation);

            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            List<AliasRuleData> aliasRuleDataList = new List<AliasRuleData>();
            // One criteria object serves both branches. A template has a single type, so at most
            // one filter is ever added to it.
            AliasRuleCriteria criteria = new AliasRuleCriteria();

            if (templateType == EkEnumeration.TemplateType.UserProfile)
            {
                if (true == aliasSettingsData.IsAliasingEnabled
                    && true == aliasSettingsData.IsUserAliasingEnabled)
                {
                    // Only rules of the matching type are rebuilt (rules hold no user-defined flag);
                    // other rules stay untouched.
                    criteria.AddFilter( AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.User);

                    aliasRuleDataList = aliasRuleManager.GetList(criteria);

                    // A null or empty list means no rules of that type exist, so no rebuild is
                    // triggered.
                    if (false == (null == aliasRuleDataList) && (0 < aliasRuleDataList.Count))
                    {                        
                        foreach(AliasRuleData aliasRuleData in aliasRuleDataList)
                        {
                            // Each matching rule is rebuilt in full, not only the aliases tied to
                            // one item.
                            generator.TriggerFullRebuild(aliasRuleData);
                        }
                    }
                    
                }
            }

            if (templateType == EkEnumeration.TemplateType.Community)
            {
                if (true == aliasSettingsData.IsAliasingEnabled
                    && true == aliasSettingsData.IsGroupAliasingEnabled)
                {
                    criteria.AddFilter(AliasRuleProperty.Type, CriteriaFilterOperator.EqualTo, EkEnumeration.AliasRuleType.Group);

                    // Group rules are filtered the same way, so only rules whose type is Group are
                    // rebuilt.
                    aliasRuleDataList = aliasRuleManager.GetList(criteria);

                    if (false == (null == aliasRuleDataList) && (0 < aliasRuleDataList.Count))
                    {                        
                        foreach(AliasRuleData aliasRuleData in aliasRuleDataList)
                        {
                            generator.TriggerFullRebuild(aliasRuleData);
                        }
                    }
                    
                }
            }
        }
    }

}
