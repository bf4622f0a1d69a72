/*
 * Tests the caching wrappers that the site hands out, working through a Site object that lives in
 * a separate domain supplied by the SiteDomain fixture. Counters such as SynonymReads count the
 * reads that reach the business object under a cache, so a count that stays unchanged shows a
 * value came from the cache. Store methods write behind the cache, as another server would, while
 * Add, Update, Move, Switch, Rename and Delete go through it and drop what it holds. The tests
 * cover synonyms, message types, permissions, widget settings, favorites, notification settings
 * and DxH connections, plus the list of every cache registration.
 */
using System;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Caching.Tests
{
    /// <summary>
    /// One SiteDomain, and so one site, is shared by every test in the class.
    /// </summary>
    public class CachedManagerTests : IClassFixture<SiteDomain>
    {
        private readonly Site site;

        public CachedManagerTests(SiteDomain siteDomain)
        {
            site = siteDomain.Site;
            // xUnit builds a new instance for each test while the site stays shared, so resetting
            // here gives each test empty data and counts starting from zero.
            site.Reset();
        }

        [Fact]
        public void ASecondReadComesFromTheCacheAndIsReadAgainOnceAChangeDropsIt()
        {
            Assert.Equal(typeof(SynonymsCache).FullName, site.SynonymsHandedOut());
            site.StoreSynonyms(1033, "car", "automobile");

            Assert.Equal(new[] { "car,automobile" }, site.ReadSynonyms(1033));
            // Another server stores a set; this site's second read is its cache's.
            Guid stored = site.StoreSynonyms(1033, "bike", "bicycle");
            // "bike,bicycle" is missing because the list came from the cache filled by the first
            // read; the count is still 1.
            Assert.Equal(new[] { "car,automobile" }, site.ReadSynonyms(1033));
            Assert.Equal(1, site.SynonymReads);

            // A set added here drops the language's list, which is read again.
            site.AddSynonyms(1033, "film", "movie");
            // AddSynonyms went through the cache and dropped 1033's list, so this read reaches the
            // store, sees all three sets and brings the count to 2.
            Assert.Equal(new[] { "car,automobile", "bike,bicycle", "film,movie" }, site.ReadSynonyms(1033));
            Assert.Equal(2, site.SynonymReads);

            // One set: cached on its first read, read again after an update drops it.
            Assert.Equal("bike,bicycle", site.ReadSynonymSet(stored));
            Assert.Equal("bike,bicycle", site.ReadSynonymSet(stored));
            // Count 3: only the first ReadSynonymSet reached the store.
            Assert.Equal(3, site.SynonymReads);
            site.UpdateSynonyms(stored, 1033, "bike", "cycle");
            Assert.Equal("bike,cycle", site.ReadSynonymSet(stored));
            // The update dropped the set, so this read is the fourth to reach the store and
            // returns the new "bike,cycle".
            Assert.Equal(4, site.SynonymReads);
        }

        [Fact]
        public void EveryCacheTheSiteNamesIsHandedOutOverTheBusinessObjectOfItsInterface()
        {
            // Each entry reads as "interface -> cache class over inner class".
            string[] registrations = site.CachingRegistrations();

            Assert.True(registrations.Length > 30);
            foreach (string registration in registrations)
            {
                Assert.Matches(@"^\w+ -> Jallavik\.Cms\.BusinessObjects\.Caching\.[\w.]+Cache over [\w.]+$", registration);
                // Rules out a cache with no object under it and a cache over another cache.
                Assert.DoesNotMatch(@" over (nothing|[\w.]+Cache)$", registration);
            }
            Assert.Contains("ISynonyms -> Jallavik.Cms.BusinessObjects.Caching.SynonymsCache over " + typeof(InMemorySynonyms).FullName, registrations);
        }

        [Fact]
        public void ACallerChangingWhatItReadLeavesTheCachedCopyAsItWas()
        {
            site.StoreSynonyms(1033, "car", "automobile");
            site.ReadSynonyms(1033);

            // The caller changes the object it got back; the cached copy keeps "automobile", and
            // the count stays at 1, so the value came from the cache.
            site.ChangeWhatWasRead(1033, "motorcar");

            Assert.Equal(new[] { "car,automobile" }, site.ReadSynonyms(1033));
            Assert.Equal(1, site.SynonymReads);
        }

        [Fact]
        public void InPreviewEveryReadGoesToTheBusinessObjectAndNothingIsKept()
        {
            site.StoreSynonyms(1033, "car", "automobile");
            site.Preview(true);
            site.ReadSynonyms(1033);
            site.ReadSynonyms(1033);
            // Both preview reads reached the business object.
            Assert.Equal(2, site.SynonymReads);

            site.Preview(false);
            site.ReadSynonyms(1033);
            site.ReadSynonyms(1033);
            // After preview, the first read goes to the business object again (count 3), because
            // preview kept nothing, and the second comes from the cache.
            Assert.Equal(3, site.SynonymReads);
        }

        [Fact]
        public void AListIsCachedItemByItemAndReadAgainWholeWhenOneItemOrItsSegmentIsDropped()
        {
            // Ids follow the order of storing, so "Welcome" gets 1 and "Reminder" gets 2.
            long welcome = site.StoreMessageType("Welcome");
            site.StoreMessageType("Reminder");

            Assert.Equal(new[] { "1 Welcome", "2 Reminder" }, site.ReadMessageTypes());
            Assert.Equal(new[] { "1 Welcome", "2 Reminder" }, site.ReadMessageTypes());
            Assert.Equal(1, site.MessageTypeReads);

            // Dropping the key of one item, here 1, makes the next list read go back to the store.
            site.Drop("cmsMessageTypeCache:" + welcome);
            site.ReadMessageTypes();
            Assert.Equal(2, site.MessageTypeReads);

            // The items were put with the segment all cached business objects share.
            site.Drop("Segment:Jallavik");
            // Stored behind the cache after the segment is dropped, so the list read reaches the
            // store, sees three items and brings the count to 3.
            site.StoreMessageType("Invitation");
            Assert.Equal(new[] { "1 Welcome", "2 Reminder", "3 Invitation" }, site.ReadMessageTypes());
            Assert.Equal(3, site.MessageTypeReads);
        }

        [Fact]
        public void APermissionIsCachedForItsLanguageAndApartForAFolderOfTheSameId()
        {
            // Same user 7 and id 42 throughout: content in 1033 may be edited, content in 1036 may
            // not, and neither may the folder.
            site.StorePermission("content", 7, 42, 1033, true);
            site.StorePermission("content", 7, 42, 1036, false);
            site.StorePermission("folder", 7, 42, 1033, false);

            Assert.True(site.CanEditContent(7, 42, 1033));
            Assert.False(site.CanEditContent(7, 42, 1036));
            Assert.False(site.CanEditFolder(7, 42, 1033));
            // Still true after the folder read, so the folder entry did not overwrite the content
            // entry of the same id.
            Assert.True(site.CanEditContent(7, 42, 1033));
        }

        [Fact]
        public void EverySettingOfAWidgetIsReturnedOnTheFirstReadAndTheNext()
        {
            site.StoreWidgetSetting(3, "color", "red");
            site.StoreWidgetSetting(3, "size", "10");

            Assert.Equal(new[] { "color=red", "size=10" }, site.ReadWidgetSettings(3));
            // The second read, from the cache, still holds both settings.
            Assert.Equal(new[] { "color=red", "size=10" }, site.ReadWidgetSettings(3));
        }

        [Fact]
        public void AFavoriteAndItsListAreReadAgainOnceTheFavoriteIsMovedOrDeleted()
        {
            site.StoreFavorite(7, 42, 1);
            Assert.Equal(1, site.ReadFavoriteFolder(7, 42));
            Assert.Equal(new[] { "42 in 1" }, site.ReadFavorites(7));

            // Both the single read and the list show folder 2 once the move goes through the
            // cache.
            site.MoveFavorite(7, 42, 2);
            Assert.Equal(2, site.ReadFavoriteFolder(7, 42));
            Assert.Equal(new[] { "42 in 2" }, site.ReadFavorites(7));

            site.DeleteFavorite(7, 42);
            Assert.Null(site.ReadFavoriteFolder(7, 42));
            Assert.Empty(site.ReadFavorites(7));
        }

        [Fact]
        public void AFavoriteCachedForOneUserIsNotHandedToAnother()
        {
            site.StoreFavorite(7, 42, 1);

            Assert.Equal(1, site.ReadFavoriteFolder(7, 42));
            // User 8 gets null although user 7's favorite 42 is cached.
            Assert.Null(site.ReadFavoriteFolder(8, 42));
        }

        [Fact]
        public void ANotificationSettingAndItsListAreReadAgainOnceTheSettingIsUpdatedOrDeleted()
        {
            site.StoreNotificationSetting(5, true);
            Assert.Equal("5 on", site.ReadNotificationSetting(5));
            Assert.Equal(new[] { "5 on" }, site.ReadNotificationSettings());

            // The switch drops both the setting and the list, so both show "off".
            site.SwitchNotificationSetting(5, false);
            Assert.Equal("5 off", site.ReadNotificationSetting(5));
            Assert.Equal(new[] { "5 off" }, site.ReadNotificationSettings());

            site.DeleteNotificationSetting(5);
            Assert.Null(site.ReadNotificationSetting(5));
            Assert.Empty(site.ReadNotificationSettings());
        }

        [Fact]
        public void ADxHConnectionAndItsListAreReadAgainOnceTheConnectionIsUpdatedOrDeleted()
        {
            site.StoreDxHConnection(5, "LocalWordPress");
            Assert.Equal("LocalWordPress", site.ReadDxHConnection(5));
            Assert.Equal(new[] { "LocalWordPress" }, site.ReadDxHConnections());

            // After the rename both the single read and the list show the new name, and after the
            // delete both are empty.
            site.RenameDxHConnection(5, "DynamicsLocal");
            Assert.Equal("DynamicsLocal", site.ReadDxHConnection(5));
            Assert.Equal(new[] { "DynamicsLocal" }, site.ReadDxHConnections());

            site.DeleteDxHConnection(5);
            Assert.Null(site.ReadDxHConnection(5));
            Assert.Empty(site.ReadDxHConnections());
        }
    }
}
