/*
 * Refreshes aliases for a library item after it is updated. The only gate is global aliasing;
 * there is no separate library flag, and no base hook is called.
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

    public class LibraryAliasStrategy : LibraryStrategy
    {
        public override void OnAfterUpdate(LibraryData libraryData, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if (true == aliasSettingsData.IsAliasingEnabled)
            {
                // Both calls use the item's content id and language id, so only that one language
                // version's aliases and templates are touched.
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // The template update below runs whether or not the alias refresh succeeded.
                generator.TargetModifed(libraryData.ContentId, libraryData.LanguageId, EkEnumeration.TargetType.Library);
                generator.UpdateContentTemplateForAliases(libraryData.ContentId, libraryData.LanguageId);
            }
        }     
    }

}
