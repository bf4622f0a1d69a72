/*
 * Passes taxonomy changes to the alias generator: item assignment and removal, category updates,
 * deletion and copying. Every handler reads the current request's alias settings and does nothing
 * unless global aliasing and taxonomy aliasing are both enabled. The assign and remove handlers
 * parse a comma-separated id list from the request. They make one generator call for each id that
 * parses, using the taxonomy id and language from the same request. No handler calls its base
 * method, and no state is kept between calls.
 */
namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Settings.UrlAliasing.Extensions;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Common;
    using Jallavik.Cms;
    using System;

    public class TaxonomyAliasStrategy : TaxonomyStrategy
    {
        public override void OnAfterAssignItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if (true == aliasSettingsData.IsAliasingEnabled && (true == aliasSettingsData.IsTaxonomyAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

                // For the list "12, 15,abc,,20" the pieces are "12", " 15", "abc", "" and "20".
                // TryParse accepts the space-padded " 15" under its default number style, so ids
                // 12, 15 and 20 each get a call, while "abc" and the empty piece are skipped
                // without error.
                string[] taxonIDlist = request.TaxonomyIdList.Split(new char[] { ',' });

                foreach (string taxonIDtoAssign in taxonIDlist)
                {
                    long taxonIDval = 0;
                    if (long.TryParse(taxonIDtoAssign, out taxonIDval))
                    {
                        // The taxonomy is the source and each parsed id is the target. An id
                        // listed twice produces two calls.
                        generator.AssignedToSource(request.TaxonomyId, EkEnumeration.AliasRuleType.Taxonomy, taxonIDval, request.TaxonomyLanguage);
                    }
                }

            }
        }


        public override void OnAfterRemoveItem(TaxonomyRequest request, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if (true == aliasSettingsData.IsAliasingEnabled && (true == aliasSettingsData.IsTaxonomyAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                
                string[] taxonIDlist = request.TaxonomyIdList.Split(new char[] { ',' });

                foreach (string taxonIDtoRemove in taxonIDlist)
                {
                    long taxonIDval = 0;
                    if (long.TryParse(taxonIDtoRemove, out taxonIDval))
                    {
                        // The removal list is split and parsed by the same rules as the assign
                        // loop, so the same ids are matched for removal.
                        generator.RemovedFromSource(request.TaxonomyId, EkEnumeration.AliasRuleType.Taxonomy, taxonIDval, request.TaxonomyLanguage);
                    }
                }

            }
        }


        public override void OnAfterUpdate(TaxonomyData taxonomyData, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsTaxonomyAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                
                // Only the updated language's aliases are regenerated, keyed by TaxonomyId and
                // LanguageId.
                generator.SourceModified(taxonomyData.TaxonomyId, EkEnumeration.AliasRuleType.Taxonomy, taxonomyData.LanguageId);
            }
        }


        public override void OnBeforeDelete(long id, int languageId, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsTaxonomyAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                
                // This runs before the delete, so the taxonomy still exists while its aliases for
                // this language are cleared.
                generator.SourceDeleted(id, languageId, EkEnumeration.AliasRuleType.Taxonomy);

            }
        }

        public override void OnAfterCopy(long sourceId, long newId, int languageId, bool deleteSource, CmsEventArgs eventArgs)
        { 
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            AliasSettings aliasSettingsData = aliasSettingsManager.Get();
            if ((true == aliasSettingsData.IsAliasingEnabled) && (true == aliasSettingsData.IsTaxonomyAliasingEnabled))
            {
                IAliasGenerator generator = ObjectFactory.GetAliasGenerator(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
                IAliasManager aliasManager = ObjectFactory.GetAliasManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());

                // The source is rebuilt first, then the copy. A newId of 0 skips the second
                // rebuild: for example, sourceId 7 with newId 0 rebuilds only taxonomy 7.
                generator.TriggerFullRebuild(sourceId, EkEnumeration.AliasRuleType.Taxonomy, languageId);
                if (0 != newId)
                    generator.TriggerFullRebuild(newId, EkEnumeration.AliasRuleType.Taxonomy, languageId);
            }
        }
    }

}
