/*
 * After a blog post is published and global aliasing is on, this tells the alias generator the
 * post changed, then updates the content template for aliases. Both calls use the post's own Id
 * and LanguageId. When aliasing is off, nothing happens.
 */
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility.Content;
using Jallavik.Cms.Extensibility;


namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    public class BlogAliasStrategy : BlogStrategy
    {
        public override void OnAfterPublishBlogPost(ContentData data, CmsEventArgs args)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

            Settings.UrlAliasing.DataObjects.AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled)
            {
                // Fire an event to UrlAlaisigXml
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                // Alert alias generator
                aliasGenerator.TargetModifed(data.Id, data.LanguageId, EkEnumeration.TargetType.EkItem);

                // update content block to make sure published alias is used if content takes preference. 
                aliasGenerator.UpdateContentTemplateForAliases(data.Id, data.LanguageId);
            }
        }
    }
}
