/*
 * Keeps folder-based URL aliases in step with folder edits, deletes, copies and moves by passing
 * each event to the alias generator. Every handler first reads the alias settings for the current
 * request and acts only when global aliasing and folder aliasing are both on. The move handler is
 * the exception: it also acts when manual aliasing is on. A new settings manager and generator are
 * fetched from the request information on every call, so no state is kept between events. The base
 * folder hook is called only inside the enabled branch, after the generator call, so it is skipped
 * whenever the settings gate fails.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Settings.UrlAliasing.Extensions;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Common;
    using Jallavik.Cms;
    using Jallavik.Cms.ObjectStrategies;
    using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;

    public class FolderAliasStrategy : FolderStrategy
    {
        public override void OnAfterUpdateFolder(FolderData folderData, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsFolderAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // The language argument is fixed at 0 here. SourceModified takes the id, then the
                // rule type, then the language.
                generator.SourceModified(folderData.Id, EkEnumeration.AliasRuleType.Folder, 0);
                base.OnAfterUpdateFolder(folderData, eventArgs);
            }
        }

        public override void OnBeforeDeleteFolder(long Id, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsFolderAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // This runs before the folder is removed. SourceDeleted takes the id, then the
                // language, then the rule type, which is a different argument order from
                // SourceModified and TriggerFullRebuild.
                generator.SourceDeleted(Id, 0, EkEnumeration.AliasRuleType.Folder);
                base.OnBeforeDeleteFolder(Id, eventArgs);
            }
        }


        public override void OnAfterCopy(long oldFolderID, long newFolderID, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsFolderAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // Only the new copy's folder rules are rebuilt. The original folder's aliases are
                // not touched.
                generator.TriggerFullRebuild(newFolderID, EkEnumeration.AliasRuleType.Folder, 0);
                base.OnAfterCopy(oldFolderID, newFolderID, eventArgs);
            }
        }

        public override void OnAfterMove(long folderID, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled))
            {
                // If manual aliasing is on but folder aliasing is off, only the site id update
                // runs. If folder aliasing is on, the site id is updated first and the full folder
                // rebuild follows.
                if ((true == aliasSettingsData.IsFolderAliasingEnabled) || (true == aliasSettingsData.IsManualAliasingEnabled))
                {
                    IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

                    generator.UpdateSiteIdForAliasMove(folderID);

                    if(true == aliasSettingsData.IsFolderAliasingEnabled)
                        generator.TriggerFullRebuild(folderID, EkEnumeration.AliasRuleType.Folder, 0);

                    base.OnAfterMove(folderID, eventArgs);
                }
            }
        }
    }

}
