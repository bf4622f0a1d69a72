/*
 * Reacts to alias-rule changes by regenerating, disabling or deleting the aliases a rule produces.
 * Each handler builds an alias settings manager from the current request information and does
 * nothing unless the global IsAliasingEnabled setting is on. Adds and updates pass the rule to
 * TriggerFullRebuild. An update that moves a Folder or Taxonomy rule to another source first
 * rebuilds for the old source. Custom rules keep their aliases and have them disabled or enabled
 * by rule id, while other rule types have their aliases deleted on disable and rebuilt on enable.
 */
using System;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    public class AliasConfigurationStrategy : UrlAliasingStrategy
    {
        #region events

        /// <summary>
        /// Runs after a rule is stored. A new rule has no earlier source to clean up, so a single
        /// rebuild from its own data is enough.
        /// </summary>
        public override void OnAfterAddAliasRule(AliasRuleData data, Jallavik.Cms.Extensibility.CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettings = aliasSettingsManager.Get();
            if (aliasSettings.IsAliasingEnabled)
            {
                // Fire an event to UrlAlaisigXml
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                aliasGenerator.TriggerFullRebuild(data);
            }
        }
        /// <summary>
        /// This overload has no previous rule to compare against. It cannot tell whether the source
        /// moved, so it only rebuilds from the new data, the same as an add.
        /// </summary>
        public override void OnAfterUpdateAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettings = aliasSettingsManager.Get();
            if (aliasSettings.IsAliasingEnabled)
            {
                // Fire an event to UrlAlaisigXml
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                aliasGenerator.TriggerFullRebuild(data);
            }
        }

        public override void OnAfterUpdateAliasRule(AliasRuleData oldData, AliasRuleData data, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettings = aliasSettingsManager.Get();
            if (aliasSettings.IsAliasingEnabled)
            {
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                bool assignedSourceChanged = false;

                if (oldData.SourceId != data.SourceId)
                {
                    assignedSourceChanged = true;
                }

                // Example: a Folder rule moved from source 5 to source 9 first triggers
                // TriggerFullRebuild(5, Folder, languageId) below and then
                // TriggerFullRebuild(data) for source 9. The old-source call passes the new rule's
                // Type and LanguageId with the old SourceId. A Custom, User or Group rule whose
                // source changed gets only the final call.
                if ((data.Type == EkEnumeration.AliasRuleType.Taxonomy) || (data.Type == EkEnumeration.AliasRuleType.Folder))
                {
                    // If target has changed - then also need to clean with the old target

                    if (assignedSourceChanged)
                    {
                        aliasGenerator.TriggerFullRebuild(oldData.SourceId, data.Type, data.LanguageId);
                    }
                }

                // Fire an event to UrlAlaisigXml
                aliasGenerator.TriggerFullRebuild(data);
            }
        }

        /// <summary>
        /// After deletion, only Folder and Taxonomy rules cause a rebuild, keyed by their source
        /// id, type and language. Deleting a rule of any other type does nothing here.
        /// </summary>
        public override void OnAfterDeleteAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled)
            {
                if ((data.Type == EkEnumeration.AliasRuleType.Taxonomy) ||
                    (data.Type == EkEnumeration.AliasRuleType.Folder))
                {
                    IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                    aliasGenerator.TriggerFullRebuild(data.SourceId, data.Type, data.LanguageId);
                }
            }
        }

        public override void OnAfterDisableAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled)
            {
                IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // Custom aliases are kept and only disabled, so OnAfterEnableAliasRule can switch
                // them back on by rule id. Aliases of every other rule type are deleted outright.
                if (data.Type == EkEnumeration.AliasRuleType.Custom)
                {
                    aliasRuleManager.DisableAliases(data.Id);
                }
                else
                {
                    aliasRuleManager.DeleteAliases(data.Id);
                }
            }
        }

        public override void OnAfterEnableAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled)
            {
                IAliasRuleManager aliasRuleManager = ObjectFactory.GetAliasRuleManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // Non-custom aliases were deleted rather than disabled in OnAfterDisableAliasRule,
                // so enabling regenerates them from the rule instead of re-enabling stored rows.
                if (data.Type == EkEnumeration.AliasRuleType.Custom)
                {
                    aliasRuleManager.EnableAliases(data.Id);
                }
                else
                {
                    aliasGenerator.TriggerFullRebuild(data);
                }
            }
        }
        #endregion
    }
}
