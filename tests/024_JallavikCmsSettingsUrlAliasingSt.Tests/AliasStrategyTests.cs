/*
 * Drives the URL aliasing strategies directly, with AliasRecorder standing in for the alias
 * managers. Each test checks the exact, ordered list of recorded calls against the settings it
 * gave. A typical test resets the recorder with its settings and rules, then calls strategy event
 * handlers. AssertCalls then compares the recorded arrays in order, and some tests also inspect
 * the rule queries the strategies made. One test checks which strategy types the configured lists
 * hold. The last test checks that regex aliases leave the cache. Because the recorder's state is
 * static, the collection turns off parallel runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Extensibility.Content;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Xunit;

namespace Jallavik.Cms.Settings.UrlAliasing.Strategies.Tests
{
    /// <summary>
    /// AliasRecorder keeps static state, so no other test may run at the same time.
    /// </summary>
    [CollectionDefinition("Alias strategies", DisableParallelization = true)]
    public class AliasStrategiesCollection { }

    [Collection("Alias strategies")]
    public class AliasStrategyTests
    {
        static AliasStrategyTests()
        {
            // Read before anything starts HttpRuntime, which under Mono hides sections read later.
            var provider = Jallavik.Cms.Caching.Provider.CacheProviderManager.Provider;
        }

        /// <summary>
        /// Turns aliasing on and the three kinds on only when asked. Every other setting keeps the
        /// value a new AliasSettings has.
        /// </summary>
        private static AliasSettings On(bool folder = false, bool taxonomy = false, bool user = false)
        {
            return new AliasSettings { IsAliasingEnabled = true, IsFolderAliasingEnabled = folder, IsTaxonomyAliasingEnabled = taxonomy, IsUserAliasingEnabled = user };
        }

        private static object[] Call(params object[] call) { return call; }

        private static void AssertCalls(params object[][] expected)
        {
            // Compares element by element, including boxed types: a recorded 30L does not equal an
            // expected 30.
            Assert.Equal(expected, AliasRecorder.Calls.ToArray());
        }

        private static List<Type> Strategies<T>(string objectName) where T : class
        {
            return ObjectFactory.GetStrategyList<T>(objectName).Select(s => s.GetType()).ToList();
        }

        [Fact]
        public void TheSitesStrategyListsHoldTheAliasStrategies()
        {
            // Contains, not Equal: each list may hold other strategies as well.
            Assert.Contains(typeof(GroupAliasStrategy), Strategies<CommunityGroupStrategy>("CommunityGroup"));
            Assert.Contains(typeof(ContentAliasStrategy), Strategies<ContentStrategy>("Content"));
            Assert.Contains(typeof(FolderAliasStrategy), Strategies<FolderStrategy>("Folder"));
            Assert.Contains(typeof(BlogAliasStrategy), Strategies<BlogStrategy>("Blog"));
            Assert.Contains(typeof(TemplateAliasStrategy), Strategies<TemplateStrategy>("Template"));
            Assert.Contains(typeof(UserAliasStrategy), Strategies<UserStrategy>("User"));
            Assert.Contains(typeof(LibraryAliasStrategy), Strategies<LibraryStrategy>("Library"));
            // The Taxonomy list also names 023's SearchTaxonomyStrategy (it takes the content and folder managers, which
            // these tests' configuration does not map; 023's tests build that list from the site's): the name it gives
            // this part's strategy is loaded alone.
            Assert.Equal(typeof(TaxonomyAliasStrategy), Type.GetType("Jallavik.Cms.Settings.UrlAliasing.Strategies.TaxonomyAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies", true));
            // Compared by full name, not by type.
            Assert.Contains("Jallavik.Cms.Settings.UrlAliasing.Strategies.CatalogEntryAliasStrategy", Strategies<CatalogEntryStrategy>("CatalogEntry").Select(t => t.FullName));
            // Equal on a sequence: the UrlAliasing list must hold exactly these four types, in
            // this order, by short name.
            Assert.Equal(new[] { "RegExAliasStrategy", "AliasConfigurationStrategy", "SearchUrlAliasingStrategy", "AliasSettingsStrategy" },
                Strategies<UrlAliasingStrategy>("UrlAliasing").Select(t => t.Name));
        }

        [Fact]
        public void PublishedContentHasItsAliasesRegeneratedWhileAliasingIsOn()
        {
            // LanguageId 1036 differs from the request's 1033, which shows which language each
            // call uses.
            var content = new ContentData { Id = 30, LanguageId = 1036 };

            // With the settings a new AliasSettings has, publishing is expected to record nothing.
            AliasRecorder.Reset(new AliasSettings());
            new ContentAliasStrategy().OnAfterPublishContent(content, new CmsEventArgs());
            AssertCalls();

            AliasRecorder.Reset(On());
            new ContentAliasStrategy().OnAfterPublishContent(content, new CmsEventArgs());
            // The generator regenerates and the mapping layer deletes the aliases of a Content target.
            AssertCalls(Call("TargetModifed", 30L, 1036, EkEnumeration.TargetType.Content), Call("UpdateContentTemplateForAliases", 30L, 1036));

            // Deleted content loses its aliases in the request's language even with aliasing off.
            AliasRecorder.Reset(new AliasSettings());
            new ContentAliasStrategy().OnAfterDeleteContent(30, new CmsEventArgs());
            // Language 1033 comes from TestRequestInfo, not from the content, because only the id
            // is passed.
            AssertCalls(Call("Delete", 30L, EkEnumeration.TargetType.Content, 1033));
        }

        [Fact]
        public void NewContentTakesTheAliasesOfItsFolderOnlyWhileFolderAliasingIsOn()
        {
            var content = new ContentData { Id = 30, LanguageId = 1033, FolderId = 7 };

            AliasRecorder.Reset(On());
            new ContentAliasStrategy().OnAfterAddContent(content, new CmsEventArgs());
            // With aliasing on but folder aliasing off, adding content is expected to record
            // nothing.
            AssertCalls();

            AliasRecorder.Reset(On(folder: true));
            new ContentAliasStrategy().OnAfterAddContent(content, new CmsEventArgs());
            // Folder 7 is the source and content 30 the target.
            AssertCalls(Call("AssignedToSource", 7L, EkEnumeration.AliasRuleType.Folder, 30L, 1033));
        }

        [Fact]
        public void ExpiredContentHasItsAliasesUpdated()
        {
            AliasRecorder.Reset(On());
            // The end-date action as the content store holds it.
            new ContentAliasStrategy().OnAfterContentArchive(new ContentData { Id = 30, LanguageId = 1033, EndDateAction = 1 }, new CmsEventArgs());
            new ContentAliasStrategy().OnAfterContentArchive(new ContentData { Id = 31, LanguageId = 1033, EndDateAction = 2 }, new CmsEventArgs());

            // Of the two archives, only the one with EndDateAction 1 records a call, with
            // isRestored false.
            AssertCalls(Call("UpdateAliasForContentExpire", 30L, 1033, false));
        }

        [Fact]
        public void DisablingARuleKeepsTheAliasesOfAManualRuleAndDeletesTheOthers()
        {
            AliasRecorder.Reset(On());
            var strategy = new AliasConfigurationStrategy();
            strategy.OnAfterDisableAliasRule(new AliasRuleData { Id = 4, Type = EkEnumeration.AliasRuleType.Manual }, new CmsEventArgs());
            strategy.OnAfterDisableAliasRule(new AliasRuleData { Id = 5, Type = EkEnumeration.AliasRuleType.Folder }, new CmsEventArgs());
            strategy.OnAfterEnableAliasRule(new AliasRuleData { Id = 4, Type = EkEnumeration.AliasRuleType.Manual }, new CmsEventArgs());
            strategy.OnAfterEnableAliasRule(new AliasRuleData { Id = 5, Type = EkEnumeration.AliasRuleType.Folder }, new CmsEventArgs());

            // A Manual rule is disabled and enabled in place. A Folder rule has its aliases
            // deleted, and a full rebuild when it is enabled again.
            AssertCalls(Call("DisableAliases", 4L), Call("DeleteAliases", 5L), Call("EnableAliases", 4L), Call("TriggerFullRebuild", 5L));
        }

        [Fact]
        public void ARuleMovedToAnotherSourceRebuildsTheOldSourceBeforeItself()
        {
            AliasRecorder.Reset(On());
            var old = new AliasRuleData { Id = 5, Type = EkEnumeration.AliasRuleType.Folder, SourceId = 70, LanguageId = 1033 };
            var moved = new AliasRuleData { Id = 5, Type = EkEnumeration.AliasRuleType.Folder, SourceId = 71, LanguageId = 1033 };
            new AliasConfigurationStrategy().OnAfterUpdateAliasRule(old, moved, new CmsEventArgs());
            // The same source on both sides, so only the rule itself should be rebuilt.
            new AliasConfigurationStrategy().OnAfterUpdateAliasRule(moved, moved, new CmsEventArgs());

            // Trace: 70 to 71 gives a rebuild of source 70, then of rule 5. The second call, with
            // no source change, gives only rule 5.
            AssertCalls(Call("TriggerFullRebuild", 70L, EkEnumeration.AliasRuleType.Folder, 1033), Call("TriggerFullRebuild", 5L), Call("TriggerFullRebuild", 5L));
        }

        [Fact]
        public void SwitchingFolderAliasingSetsTheFolderRulesOffBeforeTheUpdateAndOnAfterIt()
        {
            AliasRecorder.Reset(On(folder: true));
            AliasRecorder.Rules.Add(new AliasRuleData { Id = 8, Type = EkEnumeration.AliasRuleType.Folder, IsEnabled = true });
            var strategy = new AliasSettingsStrategy();

            strategy.OnBeforeUpdateSetting(AliasSettingName.IsFolderAliasingEnabled, "0", 0, new CmsEventArgs());
            strategy.OnAfterUpdateSetting(AliasSettingName.IsFolderAliasingEnabled, "0", 0, new CmsEventArgs());
            strategy.OnBeforeUpdateSetting(AliasSettingName.IsFolderAliasingEnabled, "1", 0, new CmsEventArgs());
            strategy.OnAfterUpdateSetting(AliasSettingName.IsFolderAliasingEnabled, "1", 0, new CmsEventArgs());

            // Four handler calls record two updates: rule 8 off, then rule 8 on.
            AssertCalls(Call("Update", 8L, false), Call("Update", 8L, true));
            // Both times the rules are asked for by their type, the column the rule store filters on.
            foreach (AliasRuleCriteria query in AliasRecorder.Queries)
            {
                CriteriaFilter<AliasRuleProperty> filter = Assert.Single(query.Filters);
                Assert.Equal(AliasRuleProperty.Type, filter.Field);
                // The filter value is compared as the enum's int value.
                Assert.Equal((int)EkEnumeration.AliasRuleType.Folder, filter.Value);
            }
            // Two queries: one for switching off and one for switching on.
            Assert.Equal(2, AliasRecorder.Queries.Count);
        }

        [Fact]
        public void SwitchingAliasingOffAndOnAgainSetsTheRulesOfTheEnabledTypesOffAndOn()
        {
            AliasRecorder.Reset(On(folder: true, taxonomy: true));
            AliasRecorder.Rules.Add(new AliasRuleData { Id = 8, Type = EkEnumeration.AliasRuleType.Folder, IsEnabled = true });
            var strategy = new AliasSettingsStrategy();

            strategy.OnBeforeUpdateSetting(AliasSettingName.IsAliasingEnabled, "0", 0, new CmsEventArgs());
            strategy.OnAfterUpdateSetting(AliasSettingName.IsAliasingEnabled, "1", 0, new CmsEventArgs());

            // The same rule set is expected off, then on, across the two handlers.
            AssertCalls(Call("Update", 8L, false), Call("Update", 8L, true));
            // A rule has one type, so it is matched by any enabled type.
            Assert.All(AliasRecorder.Queries, q => Assert.Equal(LogicalOperation.Or, Assert.Single(q.FilterGroups).Condition));
        }

        [Fact]
        public void AChangedProfileTemplateRebuildsTheUserRules()
        {
            AliasRecorder.Reset(On(user: true));
            AliasRecorder.Rules.Add(new AliasRuleData { Id = 9, Type = EkEnumeration.AliasRuleType.User });

            new TemplateAliasStrategy().OnAfterUpdateTemplate(new TemplateData { Type = EkEnumeration.TemplateType.User }, new CmsEventArgs());
            // A Group template is expected to record nothing.
            new TemplateAliasStrategy().OnAfterUpdateTemplate(new TemplateData { Type = EkEnumeration.TemplateType.Group }, new CmsEventArgs());

            AssertCalls(Call("TriggerFullRebuild", 9L));
            // Here the single filter's value is compared as the enum itself, not as an int.
            Assert.Equal(EkEnumeration.AliasRuleType.User, Assert.Single(Assert.Single(AliasRecorder.Queries).Filters).Value);
        }

        [Fact]
        public void ItemsAssignedToACategoryGetItsAliasesForEachNumberInTheList()
        {
            AliasRecorder.Reset(On(taxonomy: true));
            // From "12,x,,40" only 12 and 40 are expected to be assigned. "x" and the empty entry
            // record nothing.
            var request = new TaxonomyRequest { TaxonomyId = 3, TaxonomyLanguage = 1033, TaxonomyIdList = "12,x,,40" };

            new TaxonomyAliasStrategy().OnAfterAssignItem(request, new CmsEventArgs());
            new TaxonomyAliasStrategy().OnAfterRemoveItem(new TaxonomyRequest { TaxonomyId = 3, TaxonomyLanguage = 1033, TaxonomyIdList = "40" }, new CmsEventArgs());

            AssertCalls(Call("AssignedToSource", 3L, EkEnumeration.AliasRuleType.Taxonomy, 12L, 1033),
                Call("AssignedToSource", 3L, EkEnumeration.AliasRuleType.Taxonomy, 40L, 1033),
                Call("RemovedFromSource", 3L, EkEnumeration.AliasRuleType.Taxonomy, 40L, 1033));
        }

        [Fact]
        public void AFolderMovedUnderManualAliasingAloneKeepsItsAliasesOnTheNewSite()
        {
            // Manual aliasing alone: a move only updates the site id.
            AliasRecorder.Reset(new AliasSettings { IsAliasingEnabled = true, IsManualAliasingEnabled = true });
            new FolderAliasStrategy().OnAfterMove(7, new CmsEventArgs());
            // Reset kept this Settings object, so the next move sees folder aliasing on.
            AliasRecorder.Settings.IsFolderAliasingEnabled = true;
            new FolderAliasStrategy().OnAfterMove(7, new CmsEventArgs());

            // With folder aliasing on, the move also rebuilds folder 7's aliases, with language 0.
            AssertCalls(Call("UpdateSiteIdForAliasMove", 7L), Call("UpdateSiteIdForAliasMove", 7L), Call("TriggerFullRebuild", 7L, EkEnumeration.AliasRuleType.Folder, 0));
        }

        [Fact]
        public void AChangedOrDeletedRegExAliasLeavesTheCache()
        {
            Context.Cache.Add("regExAlias:5_^/a", "news.aspx");
            Context.Cache.Add("regExAlias:42", "news.aspx");

            // Updating alias 5 with expression "^/a" must remove only that entry and leave alias
            // 42 cached.
            new RegExAliasStrategy().OnAfterUpdateRegExAlias(new UrlAliasRegExData("News", 5, "^/a", "news.aspx"), new CmsEventArgs());
            Assert.Null(Context.Cache.Get("regExAlias:5_^/a"));
            Assert.NotNull(Context.Cache.Get("regExAlias:42"));

            // Deleting by id 42 removes the key "regExAlias:42".
            new RegExAliasStrategy().OnAfterDeleteRegExAlias(42, new CmsEventArgs());
            Assert.Null(Context.Cache.Get("regExAlias:42"));
        }
    }
}
