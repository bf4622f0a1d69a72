/*
 * Keeps the aliases of catalog entries in step with entry add, publish and delete, in the same way
 * the content handlers do. Add requires both the global and the folder aliasing switches and
 * assigns the entry to its folder's alias source. Publish requires only the global switch and
 * refreshes the entry's aliases, while delete removes them without checking either switch. The
 * base implementations of add and publish are called only inside the enabled branch, so they do
 * not run when aliasing is off.
 */
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    /// <summary>
    /// Declared without an access modifier, so the class is internal to its assembly.
    /// </summary>
    class CatalogEntryAliasStrategy : CatalogEntryStrategy
    {
        public override void OnAfterAdd(EntryData entryData, CmsEventArgs args)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled && aliasSettings.IsFolderAliasingEnabled)
            {
                // Fire an event to UrlAlaisigXml
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // Passes the entry's FolderId as the source with the Folder rule type, together
                // with the entry's own id and language.
                aliasGenerator.AssignedToSource(entryData.FolderId, EkEnumeration.AliasRuleType.Folder, entryData.Id, entryData.LanguageId);
                base.OnAfterAdd(entryData, args);
            }
        }
        public override void OnAfterPublish(long entryId, CmsEventArgs args)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled)
            {
                // Only the entry id is passed to this hook, so both generator calls take the
                // language from the request's ContentLanguage.
                EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
               
                // Fire an event to UrlAlaisigXml
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(requestInfo);

                
                // Alert alias generator
                aliasGenerator.TargetModifed(entryId, requestInfo.ContentLanguage, EkEnumeration.TargetType.EkItem);
                // update content block to make sure published alias is used if content takes preference. 
                aliasGenerator.UpdateContentTemplateForAliases(entryId, requestInfo.ContentLanguage);

                base.OnAfterPublish(entryId, args);
            }
        }
        public override void OnAfterDelete(long entryId, CmsEventArgs args)
        {
            EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(requestInfo);

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            // Deletion runs whatever the alias settings say. It removes aliases only for the
            // request's current content language.
            aliasGenerator.Delete(entryId, EkEnumeration.TargetType.EkItem, requestInfo.ContentLanguage);
        }
    }
}
