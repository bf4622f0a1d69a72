/*
 * Updates community group aliases when a group is added, updated or deleted. Each handler acts
 * only when global aliasing and group aliasing are both enabled in the current request's settings.
 * The settings manager and generator are obtained fresh on each call. Unlike the folder handlers,
 * none of these methods calls its base method.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Settings.UrlAliasing.Extensions;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Common;
    using Jallavik.Cms;

    public class GroupAliasStrategy : CommunityGroupStrategy
    {
        public override void OnAdd(CommunityGroupData groupData, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsGroupAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // The source id is 0 and the group id goes in the target position. The language is
                // the fixed value 1033 rather than a value taken from groupData.
                generator.AssignedToSource(0, EkEnumeration.AliasRuleType.Group, groupData.Id, 1033); ;
            }
        }

        public override void OnUpdate(CommunityGroupData groupData, CmsEventArgs eventArgs)
        {

            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsGroupAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // Aliases that target this group are refreshed by group id, again with the fixed
                // language 1033.
                generator.TargetModifed(groupData.Id, 1033, Jallavik.Cms.Common.EkEnumeration.TargetType.Group);
            }
        }

        public override void OnDelete(long id, CmsEventArgs eventArgs)
        {

            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsGroupAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // The group's aliases are removed by target id and type, with 0 as the third
                // argument where the other calls pass a language.
                generator.Delete(id, Jallavik.Cms.Common.EkEnumeration.TargetType.Group, 0);
            }
        }
    }

}
