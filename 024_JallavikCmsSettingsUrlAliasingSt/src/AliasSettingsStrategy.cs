/*
 * Keeps the enabled state of stored alias rules in step with the alias settings switches. Setting
 * a switch to any value other than "1" disables rules in the before-update hook. Setting it to "1"
 * enables rules in the after-update hook, so each hook only moves rules in one direction. Both
 * hooks dispatch on the setting name, either to a helper for one rule type or to a helper for the
 * global switch that covers only the types whose own flags are on. Each helper reads matching
 * rules through an alias rule manager, sets IsEnabled and saves every rule with its own Update
 * call.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    public class AliasSettingsStrategy : UrlAliasingStrategy
    {
        #region event overrides

        /// <summary>
        /// settingsValue is cast to string, so it must be a string or null, and any other type
        /// throws InvalidCastException at the cast. A null value differs from "1" and therefore
        /// counts as switching off. Setting names without a case leave rules untouched.
        /// </summary>
        public override void OnBeforeUpdateSetting(AliasSettingName settingsName, object settingsValue, long siteID, CmsEventArgs eventArgs)
        {
            // want to check before the update that if the value represents false we ensure that all the rules associated with it are disabled
            // This is a safety catch - inverse are the OnAfterUpdate events
            if (((string)settingsValue) != "1")
            {
                switch (settingsName)
                {
                    case AliasSettingName.IsAliasingEnabled:
                        // This runs while the stored settings still hold their old values.
                        // processEnableDisableAliasing reads those per-type flags to pick which
                        // rule types to disable.
                        processEnableDisableAliasing(false);
                        break;
                    case AliasSettingName.IsManualAliasingEnabled:
                        processEnableDisableManualAliasing(false);
                        break;
                    case AliasSettingName.IsFolderAliasingEnabled:
                        processEnableDisableFolder(false);
                        break;
                    case AliasSettingName.IsTaxonomyAliasingEnabled:
                        processEnableDisableTaxonomy(false);
                        break;
                    case AliasSettingName.IsUserAliasingEnabled:
                        processEnableDisableUser(false);
                        break;
                    case AliasSettingName.IsGroupAliasingEnabled:
                        processEnableDisableGroup(false);
                        break;
                    default:
                        break;
                }

            }
        }
        /// <summary>
        /// Only the value "1" triggers work here. Turning global aliasing back on re-enables the
        /// rules of the enabled types.
        /// </summary>
        public override void OnAfterUpdateSetting(AliasSettingName settingsName, object settingsValue, long siteID, CmsEventArgs eventArgs)
        {
            // Only the exact string "1" counts. Values such as "true" or " 1" do nothing in this
            // hook.
            if (((string)settingsValue) == "1")
            {
                switch (settingsName)
                {
                    case AliasSettingName.IsAliasingEnabled:
                        // This runs after the new value is stored. The helper reads the per-type
                        // flags, not the global one, to decide which rule types to re-enable.
                        processEnableDisableAliasing(true);
                        break;
                    case AliasSettingName.IsManualAliasingEnabled:
                        processEnableDisableManualAliasing(true);
                        break;
                    case AliasSettingName.IsFolderAliasingEnabled:
                        processEnableDisableFolder(true);
                        break;
                    case AliasSettingName.IsTaxonomyAliasingEnabled:
                        processEnableDisableTaxonomy(true);
                        break;
                    case AliasSettingName.IsUserAliasingEnabled:
                        processEnableDisableUser(true);
                        break;
                    case AliasSettingName.IsGroupAliasingEnabled:
                        processEnableDisableGroup(true);
                        break;
                    default:
                        break;
                }

            }
        }
        #endregion
        #region  private helpers
        /// <summary>
        /// Fetches every Custom rule whatever its current state and saves each one, including rules
        /// already in the requested state. Unlike the global helper, it runs even when global
        /// aliasing is off.
        /// </summary>
        private void processEnableDisableManualAliasing(Boolean enable)
        {
            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            List<AliasRuleData> data = new List<AliasRuleData>();
            // only get custom rules
            AliasRuleCriteria criteria = new AliasRuleCriteria();
            criteria.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.Custom);

            data = aliasRuleManager.GetList(criteria);

            foreach (AliasRuleData item in data)
            {
                item.IsEnabled = enable;
                aliasRuleManager.Update(item);
            }
        }
        /// <summary>
        /// Example: with manual and folder aliasing on and enable true, this loads the rules that
        /// are disabled and of type Custom or Folder, then saves each one as enabled. User,
        /// Taxonomy and Group rules are not touched.
        /// </summary>
        private void processEnableDisableAliasing(Boolean enable)
        {

            // Only need to process if at least one of the types is selected from the dashboard tri select
            Jallavik.Cms.Common.EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(requestInfo);

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            // If no type flag is on there is nothing to select, so no rules change even though the
            // global switch flipped.
            if (aliasSettings.IsManualAliasingEnabled || aliasSettings.IsFolderAliasingEnabled || aliasSettings.IsTaxonomyAliasingEnabled
                || aliasSettings.IsUserAliasingEnabled || aliasSettings.IsGroupAliasingEnabled)
            {

                IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

                List<AliasRuleData> data = new List<AliasRuleData>();
                // The IsEnabled filter below compares against !enable, which selects only rules in
                // the opposite state. Rules already in the requested state are therefore neither
                // loaded nor saved again.
                AliasRuleCriteria criteria = new AliasRuleCriteria();

                // we are looping through all the types and if they are enabled that we do something with them
                criteria.AddFilter(AliasRuleProperty.IsEnabled, CriteriaFilterOperator.EqualTo, !enable);

                // The type filters are joined with Or, so a rule of any enabled type matches.
                CriteriaFilterGroup<AliasRuleProperty> criteriaGroup = new CriteriaFilterGroup<AliasRuleProperty>();
                criteriaGroup.Condition = LogicalOperation.Or;

                if (aliasSettings.IsManualAliasingEnabled)
                {
                    criteriaGroup.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.Custom);
                }
                if (aliasSettings.IsFolderAliasingEnabled)
                {
                    criteriaGroup.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.Folder);
                }
                if (aliasSettings.IsTaxonomyAliasingEnabled)
                {
                    criteriaGroup.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.Taxonomy);
                }
                if (aliasSettings.IsUserAliasingEnabled)
                {
                    criteriaGroup.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.User);
                }
                if (aliasSettings.IsGroupAliasingEnabled)
                {
                    criteriaGroup.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.Group);
                }

                // The Or group of type filters is attached to the criteria that already hold the
                // IsEnabled filter, before the single GetList call.
                criteria.FilterGroups.Add(criteriaGroup);
                data = aliasRuleManager.GetList(criteria);

                // One Update call is made per matching rule, so an empty result changes nothing.
                foreach (AliasRuleData item in data)
                {
                    item.IsEnabled = enable;
                    aliasRuleManager.Update(item);
                }
            }
        }
        /// <summary>
        /// Follows the same pattern as the manual helper, but for Folder rules. Every Folder rule
        /// is loaded and saved with the new state, without checking the global switch.
        /// </summary>
        private void processEnableDisableFolder(Boolean enable)
        {
            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            List<AliasRuleData> data = new List<AliasRuleData>();
            // only get folder rules
            AliasRuleCriteria criteria = new AliasRuleCriteria();
            criteria.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.Folder);

            data = aliasRuleManager.GetList(criteria);

            foreach (AliasRuleData item in data)
            {
                item.IsEnabled = enable;
                aliasRuleManager.Update(item);
            }
        }
        /// <summary>
        /// Taxonomy counterpart of the folder helper. It also updates rules that are already in the
        /// requested state.
        /// </summary>
        private void processEnableDisableTaxonomy(Boolean enable)
        {
            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            List<AliasRuleData> data = new List<AliasRuleData>();
            // only get taxonomy rules
            AliasRuleCriteria criteria = new AliasRuleCriteria();
            criteria.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.Taxonomy);

            data = aliasRuleManager.GetList(criteria);

            foreach (AliasRuleData item in data)
            {
                item.IsEnabled = enable;
                aliasRuleManager.Update(item);
            }
        }
        /// <summary>
        /// User-rule counterpart of the folder helper, with the same unconditional update of every
        /// User rule.
        /// </summary>
        private void processEnableDisableUser(Boolean enable)
        {

            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            List<AliasRuleData> data = new List<AliasRuleData>();
            // only get user rules
            AliasRuleCriteria criteria = new AliasRuleCriteria();
            criteria.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.User);

            data = aliasRuleManager.GetList(criteria);

            foreach (AliasRuleData item in data)
            {
                item.IsEnabled = enable;
                aliasRuleManager.Update(item);
            }
        }
        /// <summary>
        /// Group-rule counterpart of the folder helper, with the same unconditional update of every
        /// Group rule.
        /// </summary>
        private void processEnableDisableGroup(Boolean enable)
        {

            IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            List<AliasRuleData> data = new List<AliasRuleData>();
            // only get group rules
            AliasRuleCriteria criteria = new AliasRuleCriteria();
            criteria.AddFilter(AliasRuleProperty.RuleType, CriteriaFilterOperator.EqualTo, (int)EkEnumeration.AliasRuleType.Group);

            data = aliasRuleManager.GetList(criteria);

            foreach (AliasRuleData item in data)
            {
                item.IsEnabled = enable;
                aliasRuleManager.Update(item);
            }
        }
        #endregion
    }
}
