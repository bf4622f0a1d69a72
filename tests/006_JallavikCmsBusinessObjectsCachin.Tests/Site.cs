/*
 * Runs the site's object factory and caches in an application domain of their own. That domain is
 * configured by a rewritten copy of the site's Web.config, in which eight mapped types point to
 * the in-memory classes below. SiteDomain builds the copy, creates the domain with a Site inside
 * it, and removes both on Dispose. Site is reached through a remoting proxy, so every call a test
 * makes runs in the site's domain, where the static stores of the in-memory classes live. Tests
 * seed those stores directly, then read through ObjectFactory so the caches sit between them.
 * Reset must run between tests, because the stores and the cache outlive each call.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using Jallavik.Cms.Caching.Provider;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using Jallavik.Cms.Messaging;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Search;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Settings.DxH;
using Jallavik.Cms.Widget;
using Microsoft.Practices.Unity.Configuration;

namespace Jallavik.Cms.BusinessObjects.Caching.Tests
{
    /// <summary>
    /// The site in an application domain of its own, configured from 029's Web.config as the site
    /// runs it. The site's request information (the HTTP request and SQL Server) and the
    /// business objects the tests read through their caches (SQL Server) are not here: the copy of
    /// Web.config the domain reads maps them to the in-memory ones below, and nothing else.
    /// </summary>
    public sealed class SiteDomain : IDisposable
    {
        /// <summary>
        /// The domain the site runs in. Only Dispose unloads it, and unloading drops every static
        /// store in it.
        /// </summary>
        private readonly AppDomain domain;
        /// <summary>
        /// The rewritten Web.config in the temp folder. The domain reads it as its configuration
        /// file, so it has to exist until the domain is unloaded.
        /// </summary>
        private readonly string configFile;

        public SiteDomain()
        {
            string bin = AppDomain.CurrentDomain.BaseDirectory;
            // Five levels up from the test's bin. For a bin of R/tests/P/bin/Debug/F/, this gives
            // R, the folder that holds the site's project.
            string root = Path.GetFullPath(Path.Combine(bin, "../../../../.."));
            // Only this text is rewritten: the site's own Web.config stays as it is, and a copy is
            // written below.
            string webConfig = File.ReadAllText(Path.Combine(root, "029_JallavikCmsUXSiteWeb/Web.config"));
            // Each pair is the type Web.config maps an interface to, followed by the in-memory
            // class below that takes its place.
            foreach (var inner in new[]
            {
                new[] { "Jallavik.Cms.BusinessObjects.RequestInformationManager, Jallavik.Cms.ObjectFactory", typeof(TestRequestInfoProvider).FullName },
                new[] { "Jallavik.Cms.Search.CmsSynonyms, Jallavik.Cms.Search", typeof(InMemorySynonyms).FullName },
                new[] { "Jallavik.Cms.Messaging.CmsMessageType, Jallavik.Cms.BusinessObjects", typeof(InMemoryMessageTypes).FullName },
                new[] { "Jallavik.Cms.BusinessObjects.Settings.PermissionManager, Jallavik.Cms.BusinessObjects", typeof(InMemoryPermissions).FullName },
                new[] { "Jallavik.Cms.Widget.WidgetSettingsModel, Jallavik.Cms.BusinessObjects", typeof(InMemoryWidgetSettings).FullName },
                new[] { "Jallavik.Cms.BusinessObjects.Community.FavoriteManager, Jallavik.Cms.Community", typeof(InMemoryFavorites).FullName },
                new[] { "Jallavik.Cms.Notifications.UserNotificationSetting, Jallavik.Cms.BusinessObjects", typeof(InMemoryNotificationSettings).FullName },
                new[] { "Jallavik.Cms.BusinessObjects.Settings.DxH.DxHConnection, Jallavik.Cms.BusinessObjects", typeof(InMemoryDxHConnections).FullName },
            })
            {
                // The closing quote limits the match to this exact type name, not a longer name
                // that starts with it.
                string mapTo = "mapTo=\"" + inner[0] + "\"";
                // Throwing here stops the domain from starting with this type still mapped to the
                // site's own class.
                if (!webConfig.Contains(mapTo))
                {
                    throw new InvalidOperationException("Web.config maps nothing to " + inner[0]);
                }
                // Replace swaps every occurrence. The new value is assembly-qualified with this
                // test assembly's simple name, so Unity in the site domain resolves the in-memory
                // class from this assembly.
                webConfig = webConfig.Replace(mapTo, "mapTo=\"" + inner[1] + ", " + typeof(SiteDomain).Assembly.GetName().Name + "\"");
            }
            // A fresh GUID in the name keeps overlapping runs from overwriting each other's file.
            configFile = Path.Combine(Path.GetTempPath(), "006-site-" + Guid.NewGuid().ToString("N") + ".config");
            File.WriteAllText(configFile, webConfig);
            // ApplicationBase is the test's bin, so the new domain loads the same assemblies.
            // ConfigurationFile points ConfigurationManager in that domain at the rewritten copy.
            domain = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = bin, ConfigurationFile = configFile });
            // Site derives from MarshalByRefObject, so this returns a proxy. Its methods run in
            // the site domain, and only their arguments and return values cross between the
            // domains.
            Site = (Site)domain.CreateInstanceAndUnwrap(typeof(Site).Assembly.FullName, typeof(Site).FullName);
            // The configuration name is the folder above the framework folder. For
            // R/tests/P/bin/Debug/F/, TrimEnd drops the last separator, GetDirectoryName gives
            // R/tests/P/bin/Debug, and GetFileName gives Debug.
            Site.Start(root, Path.GetFileName(Path.GetDirectoryName(bin.TrimEnd('/', '\\'))));
        }

        /// <summary>
        /// Tests go through this proxy for every store, read and count, because the static fields
        /// of the in-memory classes in the test's own domain are separate copies.
        /// </summary>
        public Site Site { get; private set; }

        public void Dispose()
        {
            // The domain is unloaded first, so the configuration file is deleted only after
            // nothing in the domain can read it.
            AppDomain.Unload(domain);
            File.Delete(configFile);
        }
    }

    /// <summary>The calls the tests make in the site's domain.</summary>
    public class Site : MarshalByRefObject
    {
        /// <summary>
        /// The Unity section read in Start. CachingRegistrations walks its Caching container and
        /// its type aliases.
        /// </summary>
        private UnityConfigurationSection unity;
        /// <summary>
        /// The child container loaded in Start. CachingRegistrations asks it which class it maps
        /// each interface to, which is the class a cache wraps.
        /// </summary>
        private DependencyContainer inner;

        /// <summary>
        /// Finds the parts that Web.config names where the build put them (as the start lays out
        /// the site's bin), then has ObjectFactory and the cache read their sections before
        /// HttpRuntime is first used: under Mono that use hands ConfigurationManager over to the
        /// web configuration system.
        /// </summary>
        public void Start(string root, string configuration)
        {
            Jallavik.Cms.Tests.BuiltParts.Find(root, configuration);
            // The results are dropped. Each call makes ConfigurationManager read and keep its
            // section while the rewritten copy is still the file it reads.
            foreach (string section in new[] { "jallavik.framework.services/framework", "objectFactory", "jallavik.cacheProvider" })
            {
                ConfigurationManager.GetSection(section);
            }
            // Kept as typed configuration, so CachingRegistrations can list the Caching container
            // later without going back to ConfigurationManager.
            unity = (UnityConfigurationSection)ConfigurationManager.GetSection("jallavik.framework.services/unity");
            inner = DependencyContainer.LoadChildContainer();
            var container = ObjectFactory.Container;
            var provider = CacheProviderManager.Provider;
            // The caches' inner objects come from the child container, which a cache loads at its
            // first call to its inner object (a write, here, which touches no cache).
            ObjectFactory.GetSynonyms().Sync();
        }

        /// <summary>
        /// For each registration of the site's Caching container: the class ObjectFactory's
        /// container hands out for the interface, and the class the cache's inner object is.
        /// </summary>
        public string[] CachingRegistrations()
        {
            var found = new List<string>();
            foreach (RegisterElement register in unity.Containers["Caching"].Registrations)
            {
                // Type.GetType needs a real type name, so an alias declared in the section is
                // replaced by its TypeName. A name found among no aliases is used as written.
                string typeName = unity.TypeAliases.Where(a => a.Alias == register.TypeName).Select(a => a.TypeName).FirstOrDefault() ?? register.TypeName;
                // With throwOnError true, an unknown name throws here, outside the try, and ends
                // the whole listing.
                Type type = Type.GetType(typeName, true);
                try
                {
                    // The interface is known only at run time. The parameterless generic Get is
                    // therefore closed over it by reflection and invoked on the factory's
                    // container.
                    object handedOut = typeof(DependencyContainer).GetMethod("Get", Type.EmptyTypes).MakeGenericMethod(type).Invoke(ObjectFactory.Container, null);
                    // Null when the child container maps nothing to the interface; the line then
                    // says "over nothing".
                    Type innerType = inner.GetMappedType(type);
                    // Each line has the form "ISynonyms -> <handed-out class> over <inner class>",
                    // using the interface's short name and the classes' full names.
                    found.Add(type.Name + " -> " + handedOut.GetType().FullName + " over " + (innerType == null ? "nothing" : innerType.FullName));
                }
                catch (TargetInvocationException ex)
                {
                    // Invoke wraps whatever Get throws. The inner message is recorded, and the
                    // loop goes on to the next registration.
                    found.Add(type.Name + ": " + ex.InnerException.Message);
                }
            }
            return found.ToArray();
        }

        public string SynonymsHandedOut()
        {
            // The full name of the class the factory hands out for synonyms, so a test can compare
            // it with the cache class the registrations name.
            return ObjectFactory.GetSynonyms().GetType().FullName;
        }

        /// <summary>Empties the store of synonyms and message types, and the site's cache.</summary>
        public void Reset()
        {
            // The stores are static and last as long as the domain. Without Reset, one test's
            // data, counts and preview flag would carry into the next.
            InMemorySynonyms.Sets.Clear();
            InMemorySynonyms.Reads = 0;
            InMemoryMessageTypes.Types.Clear();
            InMemoryMessageTypes.Reads = 0;
            InMemoryPermissions.Stored.Clear();
            InMemoryWidgetSettings.Settings.Clear();
            InMemoryFavorites.Favorites.Clear();
            InMemoryNotificationSettings.Settings.Clear();
            InMemoryDxHConnections.Connections.Clear();
            TestRequestInfoProvider.PreviewMode = false;
            // Clearing the cache too means the next read reaches the emptied stores rather than
            // entries cached by an earlier test.
            ObjectFactory.GetCacheManager().Clear();
        }

        public void Preview(bool on)
        {
            // TestRequestInfoProvider and Favorites both read this flag, so it changes the request
            // of every later call until the next Preview or Reset.
            TestRequestInfoProvider.PreviewMode = on;
        }

        public int SynonymReads
        {
            // Counts the store's reads, not the site's: a read the cache answers leaves it
            // unchanged.
            get { return InMemorySynonyms.Reads; }
        }

        public int MessageTypeReads
        {
            get { return InMemoryMessageTypes.Reads; }
        }

        /// <summary>Stores a synonym set as another server would: past this site's cache.</summary>
        public Guid StoreSynonyms(int languageId, params string[] terms)
        {
            // NewSet gives the set and each of its terms a fresh GUID. The set's id is returned so
            // a test can read or update this set by it.
            var set = InMemorySynonyms.NewSet(languageId, terms);
            InMemorySynonyms.Sets.Add(set);
            return set.Id;
        }

        /// <summary>The terms of each set of the language, read through the factory's synonyms.</summary>
        public string[] ReadSynonyms(int languageId)
        {
            // Each set of the language becomes its comma-joined terms through Terms. For example,
            // one set of car and auto gives ["car,auto"].
            return ObjectFactory.GetSynonyms().GetList(languageId).Select(Terms).ToArray();
        }

        /// <summary>Reads the sets of the language and adds a term to the first set read.</summary>
        public void ChangeWhatWasRead(int languageId, string term)
        {
            // This changes the object the read returned, not the store, since InMemorySynonyms
            // hands out copies. A later read can show the change only if the cache returned its
            // own object. With no set in the language, [0] throws ArgumentOutOfRangeException.
            ObjectFactory.GetSynonyms().GetList(languageId)[0].Terms.Add(new SynonymSetTerm { Term = term });
        }

        public string ReadSynonymSet(Guid id)
        {
            // Gives null when no set has the id, since Terms maps a null set to null.
            return Terms(ObjectFactory.GetSynonyms().GetItem(id));
        }

        public void AddSynonyms(int languageId, params string[] terms)
        {
            // Goes through the factory, unlike StoreSynonyms, so the site's cache takes part in
            // the write.
            ObjectFactory.GetSynonyms().Add(InMemorySynonyms.NewSet(languageId, terms));
        }

        public void UpdateSynonyms(Guid id, int languageId, params string[] terms)
        {
            // The new set has fresh term ids but is given the old set id, so Update replaces the
            // stored set with that id as a whole.
            var set = InMemorySynonyms.NewSet(languageId, terms);
            set.Id = id;
            ObjectFactory.GetSynonyms().Update(set);
        }

        public long StoreMessageType(string name)
        {
            // Ids follow the count: after Reset the first type stored is 1 and the second is 2.
            var type = new CmsMessageTypeData { Id = InMemoryMessageTypes.Types.Count + 1, Name = name };
            InMemoryMessageTypes.Types.Add(type);
            return type.Id;
        }

        public string[] ReadMessageTypes()
        {
            // Each type becomes its id, a space and its name, for example "1 News". The criteria
            // are empty.
            return ObjectFactory.GetCmsMessageType().GetList(new CmsMessageTypeCriteria()).Select(t => t.Id + " " + t.Name).ToArray();
        }

        public void Drop(string key)
        {
            // Hands the key to the cache manager's InvalidateCacheSegment. The key is passed on
            // unchanged.
            ObjectFactory.GetCacheManager().InvalidateCacheSegment(key);
        }

        /// <summary>Stores whether the user may edit a content or folder in a language.</summary>
        public void StorePermission(string kind, long userId, long id, int languageId, bool canEdit)
        {
            // kind must be "content" or "folder", the words InMemoryPermissions reads with. For
            // example, content 10 for user 5 in language 1033 is keyed "content 5 10 1033".
            // Storing the same key again overwrites it.
            InMemoryPermissions.Stored[InMemoryPermissions.Key(kind, userId, id, languageId)] = canEdit;
        }

        public bool CanEditContent(long userId, long contentId, int languageId)
        {
            // CanEdit is false for any key never stored, because Read leaves it at its default.
            return ObjectFactory.GetPermissionManager().GetUserPermissionForContent(userId, contentId, languageId).CanEdit;
        }

        public bool CanEditFolder(long userId, long folderId, int languageId)
        {
            return ObjectFactory.GetPermissionManager().GetUserPermissionForFolder(userId, folderId, languageId).CanEdit;
        }

        public void StoreWidgetSetting(long widgetId, string key, string value)
        {
            // Any instance writes the static Settings. This one, made outside the factory,
            // therefore stores past the site's cache.
            new InMemoryWidgetSettings().Set(widgetId, key, value);
        }

        /// <summary>The settings of a widget, read through the factory's widget settings.</summary>
        public string[] ReadWidgetSettings(long widgetId)
        {
            // FindAll has already stripped the widget id from the keys. The "key=value" strings
            // are sorted so the result does not depend on dictionary order, for example
            // ["color=red", "size=4"].
            return ObjectFactory.GetWidgetSettingsModel().FindAll(widgetId).Select(s => s.Key + "=" + s.Value).OrderBy(s => s).ToArray();
        }

        /// <summary>Stores a user's favorite content in a folder, past this site's cache.</summary>
        public void StoreFavorite(long userId, long contentId, long folderId)
        {
            // Ids follow the count, as for message types. The folder is kept as TaxonomyId, which
            // ReadFavoriteFolder returns.
            InMemoryFavorites.Favorites.Add(new FavoriteItemData { Id = InMemoryFavorites.Favorites.Count + 1, UserId = userId, ObjectId = contentId, ObjectType = FavoriteType.Content, TaxonomyId = folderId });
        }

        /// <summary>The folder of the user's favorite content (null: none), read through the factory's favorites.</summary>
        public long? ReadFavoriteFolder(long userId, long contentId)
        {
            // The manager is made for this user, because InMemoryFavorites finds an item only
            // among the favorites of its request's user.
            FavoriteItemData favorite = Favorites(userId).GetItem(contentId, FavoriteType.Content);
            return favorite == null ? (long?)null : favorite.TaxonomyId;
        }

        /// <summary>Each favorite as "content in folder", read through the factory's favorites.</summary>
        public string[] ReadFavorites(long userId)
        {
            return Favorites(userId).GetList(new FavoriteItemCriteria()).Select(f => f.ObjectId + " in " + f.TaxonomyId).ToArray();
        }

        public void MoveFavorite(long userId, long contentId, long folderId)
        {
            // The favorite must exist: otherwise GetItem gives null and setting TaxonomyId throws.
            // Update then replaces the stored favorite that has the same Id.
            FavoriteItemData favorite = Favorites(userId).GetItem(contentId, FavoriteType.Content);
            favorite.TaxonomyId = folderId;
            Favorites(userId).Update(favorite);
        }

        public void DeleteFavorite(long userId, long contentId)
        {
            // Removes only this user's content favorite with the id. Other users' favorites of the
            // same content stay.
            Favorites(userId).Delete(contentId, FavoriteType.Content);
        }

        public void StoreNotificationSetting(long id, bool enabled)
        {
            // The constructor's second and third arguments, fixed at 7 and 1, sit in the places
            // that InMemoryNotificationSettings.Copy fills from UserId and AgentId.
            InMemoryNotificationSettings.Settings.Add(new UserNotificationSettingData(id, 7, 1) { IsEnabled = enabled });
        }

        /// <summary>The setting as "id on" or "id off" (null: none), read through the factory's settings.</summary>
        public string ReadNotificationSetting(long id)
        {
            return OnOff(ObjectFactory.GetUserNotificationSetting().GetItem(id));
        }

        public string[] ReadNotificationSettings()
        {
            return ObjectFactory.GetUserNotificationSetting().GetList(new UserNotificationSettingCriteria()).Select(OnOff).ToArray();
        }

        public void SwitchNotificationSetting(long id, bool enabled)
        {
            // The setting must exist, as GetItem gives null otherwise. Update then replaces the
            // stored setting by Id.
            UserNotificationSettingData setting = ObjectFactory.GetUserNotificationSetting().GetItem(id);
            setting.IsEnabled = enabled;
            ObjectFactory.GetUserNotificationSetting().Update(setting);
        }

        public void DeleteNotificationSetting(long id)
        {
            ObjectFactory.GetUserNotificationSetting().Delete(id);
        }

        /// <summary>Stores a DxH connection as another server would: past this site's cache.</summary>
        public void StoreDxHConnection(long id, string name)
        {
            InMemoryDxHConnections.Connections.Add(new DxHConnectionData { Id = id, ConnectionName = name });
        }

        public string ReadDxHConnection(long id)
        {
            DxHConnectionData connection = ObjectFactory.GetDxHConnection().GetItem(id);
            // Gives null when no connection has the id.
            return connection == null ? null : connection.ConnectionName;
        }

        public string[] ReadDxHConnections()
        {
            return ObjectFactory.GetDxHConnection().GetList(new DxHConnectionCriteria()).Select(c => c.ConnectionName).ToArray();
        }

        public void RenameDxHConnection(long id, string name)
        {
            // The connection must exist, as GetItem gives null otherwise. Update then replaces the
            // stored connection by Id.
            DxHConnectionData connection = ObjectFactory.GetDxHConnection().GetItem(id);
            connection.ConnectionName = name;
            ObjectFactory.GetDxHConnection().Update(connection);
        }

        public void DeleteDxHConnection(long id)
        {
            ObjectFactory.GetDxHConnection().Delete(id);
        }

        private static IFavoriteManager Favorites(long userId)
        {
            // Each call builds the request anew, with language 1033, the given user and the
            // preview flag as it stands now. It matches TestRequestInfoProvider's request except
            // for the user id.
            return ObjectFactory.GetFavoriteManager(new EkRequestInformation { ContentLanguage = 1033, UserId = userId, PreviewMode = TestRequestInfoProvider.PreviewMode });
        }

        private static string OnOff(UserNotificationSettingData setting)
        {
            // For example, setting 5 enabled gives "5 on", and a missing setting gives null.
            return setting == null ? null : setting.Id + (setting.IsEnabled ? " on" : " off");
        }

        private static string Terms(SynonymSet set)
        {
            // Terms are joined by commas with no spaces: car and auto give "car,auto", and a null
            // set gives null.
            return set == null ? null : string.Join(",", set.Terms.Select(t => t.Term));
        }
    }

    /// <summary>The site's request: the content language 1033, and preview as a test sets it.</summary>
    public class TestRequestInfoProvider : IRequestInfoProvider
    {
        /// <summary>
        /// Static, so Preview reaches every provider instance in the domain. Reset sets it back to
        /// false.
        /// </summary>
        public static bool PreviewMode;

        public EkRequestInformation GetRequestInformation()
        {
            // A new object each call, so no caller's change to one request carries into the next.
            return new EkRequestInformation { ContentLanguage = 1033, PreviewMode = PreviewMode };
        }
    }

    /// <summary>The synonym sets in memory (the site keeps them in SQL Server); counts the reads.</summary>
    public class InMemorySynonyms : ISynonyms
    {
        /// <summary>
        /// Shared by every instance in the domain, so the site's caches and Site's Store methods
        /// reach the same list.
        /// </summary>
        public static readonly List<SynonymSet> Sets = new List<SynonymSet>();
        /// <summary>
        /// Grows by one at each GetList and each GetItem, the only two calls here that read the
        /// store.
        /// </summary>
        public static int Reads;

        /// <summary>
        /// Gives fresh GUIDs to the set and to each term. A caller that needs a known set id, as
        /// UpdateSynonyms does, sets it afterwards.
        /// </summary>
        public static SynonymSet NewSet(int languageId, string[] terms)
        {
            var set = new SynonymSet { Id = Guid.NewGuid(), LanguageId = languageId };
            set.Terms.AddRange(terms.Select(t => new SynonymSetTerm { Id = Guid.NewGuid(), Term = t }));
            return set;
        }

        public List<SynonymSet> GetList(int languageId)
        {
            Reads++;
            // Copies are returned, so a caller that changes what it got changes nothing here.
            return Sets.Where(s => s.LanguageId == languageId).Select(Copy).ToList();
        }

        public SynonymSet GetItem(Guid id)
        {
            Reads++;
            return Sets.Where(s => s.Id == id).Select(Copy).FirstOrDefault();
        }

        public void Update(SynonymSet data)
        {
            // The id must be stored, or FindIndex gives -1 and the indexer throws
            // ArgumentOutOfRangeException. A copy is stored, so later changes to data do not reach
            // Sets.
            Sets[Sets.FindIndex(s => s.Id == data.Id)] = Copy(data);
        }

        public void Update(List<SynonymSet> data)
        {
            // Each set goes through the single-set Update in list order. An unknown id throws and
            // stops the rest of the list.
            data.ForEach(Update);
        }

        public SynonymSet Add(SynonymSet data)
        {
            // Stores a copy but returns the caller's own object.
            Sets.Add(Copy(data));
            return data;
        }

        public List<SynonymSet> Add(List<SynonymSet> data)
        {
            return data.Select(Add).ToList();
        }

        public void Delete(Guid id, int languageId)
        {
            Sets.RemoveAll(s => s.Id == id);
        }

        public void Sync()
        {
        }

        private static SynonymSet Copy(SynonymSet set)
        {
            // Terms get new objects too, with the same ids and text, so no list or term is shared
            // between the store and a caller.
            var copy = new SynonymSet { Id = set.Id, LanguageId = set.LanguageId };
            copy.Terms.AddRange(set.Terms.Select(t => new SynonymSetTerm { Id = t.Id, Term = t.Term }));
            return copy;
        }
    }

    /// <summary>The message types in memory (the site keeps them in SQL Server); counts the reads.</summary>
    public class InMemoryMessageTypes : ICmsMessageType
    {
        public static readonly List<CmsMessageTypeData> Types = new List<CmsMessageTypeData>();
        public static int Reads;

        public EkRequestInformation RequestInformation { get; set; }

        public CmsMessageTypeData Add(CmsMessageTypeData messageType)
        {
            // Stores the caller's object itself, unlike InMemorySynonyms, so later changes to it
            // show in the store.
            Types.Add(messageType);
            return messageType;
        }

        public CmsMessageTypeData Update(CmsMessageTypeData messageType)
        {
            // An unknown id makes FindIndex give -1, and the indexer then throws
            // ArgumentOutOfRangeException.
            Types[Types.FindIndex(t => t.Id == messageType.Id)] = messageType;
            return messageType;
        }

        public void Delete(long id)
        {
            Types.RemoveAll(t => t.Id == id);
        }

        public CmsMessageTypeData GetItem(long id)
        {
            // Counted like GetList. It returns the stored object itself, not a copy.
            Reads++;
            return Types.FirstOrDefault(t => t.Id == id);
        }

        public List<CmsMessageTypeData> GetList(CmsMessageTypeCriteria criteria)
        {
            Reads++;
            // Copies of the id and name only. Each call counts as one read, however many types
            // there are.
            return Types.Select(t => new CmsMessageTypeData { Id = t.Id, Name = t.Name }).ToList();
        }

        public List<CmsMessageTypeData> GetListRef(ref CmsMessageTypeCriteria criteria)
        {
            // GetList is given the criteria but does not read them.
            return GetList(criteria);
        }

        public List<string> GetTokenList(long messageTypeId)
        {
            return new List<string>();
        }
    }

    /// <summary>The edit right of each user on each content and folder, by language, in memory.</summary>
    public class InMemoryPermissions : IPermissionManager
    {
        /// <summary>
        /// Keyed by Key below. A missing key reads as no edit right.
        /// </summary>
        public static readonly Dictionary<string, bool> Stored = new Dictionary<string, bool>();

        public EkRequestInformation RequestInformation { get; set; }

        public UserPermissionData GetUserPermissionForContent(long userid, long contentid, int languageId)
        {
            return Read("content", userid, contentid, languageId);
        }

        public UserPermissionData GetUserPermissionForFolder(long userid, long folderid, int languageId)
        {
            return Read("folder", userid, folderid, languageId);
        }

        public UserPermissionData GetUserPermissionForContent(long contentid, int languageId)
        {
            // The user comes from RequestInformation, which must be set before these overloads are
            // called.
            return GetUserPermissionForContent(RequestInformation.UserId, contentid, languageId);
        }

        public UserPermissionData GetUserPermissionForFolder(long folderid, int languageId)
        {
            return GetUserPermissionForFolder(RequestInformation.UserId, folderid, languageId);
        }

        /// <summary>
        /// Only the four content and folder reads are supported. Every member from here down throws
        /// NotSupportedException.
        /// </summary>
        public UserPermissionData Add(UserPermissionData permissionData) { throw new NotSupportedException(); }
        public UserPermissionData Update(UserPermissionData permissionData) { throw new NotSupportedException(); }
        public void Delete(long id) { throw new NotSupportedException(); }
        public UserPermissionData GetItem(long id) { throw new NotSupportedException(); }
        public List<UserPermissionData> GetList(PermissionCriteria criteria) { throw new NotSupportedException(); }
        public List<UserPermissionData> GetListRef(ref PermissionCriteria criteria) { throw new NotSupportedException(); }
        public void DeletePermissionsForUser(ItemType type, long userId, long objectId) { throw new NotSupportedException(); }
        public void DeletePermissionForGroup(ItemType type, long groupId, long objectId) { throw new NotSupportedException(); }
        public bool IsAllowed(PermissionRequest request) { throw new NotSupportedException(); }
        public bool IsLoggedInUserAdmin() { throw new NotSupportedException(); }

        /// <summary>The key of a stored edit right: "content" or "folder", the user, the id, the language.</summary>
        public static string Key(string kind, long userId, long id, int languageId)
        {
            // The parts are joined by single spaces: ("folder", 5, 20, 1033) gives "folder 5 20
            // 1033".
            return kind + " " + userId + " " + id + " " + languageId;
        }

        private static UserPermissionData Read(string kind, long userId, long id, int languageId)
        {
            bool canEdit;
            // The returned bool is ignored, because a missing key leaves canEdit false.
            Stored.TryGetValue(Key(kind, userId, id, languageId), out canEdit);
            // A new object for each read, holding only the user and CanEdit.
            return new UserPermissionData { UserId = userId, CanEdit = canEdit };
        }
    }

    /// <summary>The settings of each widget in memory.</summary>
    public class InMemoryWidgetSettings : IWidgetSettingsModel
    {
        /// <summary>
        /// Keyed by the widget id and the setting key joined by a space, so widget 1's color is "1
        /// color".
        /// </summary>
        public static readonly Dictionary<string, string> Settings = new Dictionary<string, string>();

        public void Set(long widgetId, string key, string value)
        {
            Settings[widgetId + " " + key] = value;
        }

        public bool Get(long widgetId, string key, out string value)
        {
            return Settings.TryGetValue(widgetId + " " + key, out value);
        }

        public Dictionary<string, string> FindAll(long widgetId)
        {
            string head = widgetId + " ";
            // The trailing space in head keeps widget 1 from matching widget 12. With "1
            // color"=red and "12 size"=4, FindAll(1) matches only the first key and returns
            // color=red.
            return Settings.Where(s => s.Key.StartsWith(head)).ToDictionary(s => s.Key.Substring(head.Length), s => s.Value);
        }
    }

    /// <summary>The favorites in memory (the site keeps them in SQL Server); as the site's, one is found among the current user's.</summary>
    public class InMemoryFavorites : IFavoriteManager
    {
        /// <summary>
        /// Shared by all instances. Each instance reads the same list, and GetItem and Delete
        /// filter it by their own request's user.
        /// </summary>
        public static readonly List<FavoriteItemData> Favorites = new List<FavoriteItemData>();

        public EkRequestInformation RequestInformation { get; set; }

        public FavoriteItemData Add(FavoriteItemData favoriteItemData)
        {
            Favorites.Add(Copy(favoriteItemData));
            return favoriteItemData;
        }

        public FavoriteItemData Update(FavoriteItemData favoriteItemData)
        {
            // Replaced by Id, not by object id. An unknown Id throws ArgumentOutOfRangeException.
            Favorites[Favorites.FindIndex(f => f.Id == favoriteItemData.Id)] = Copy(favoriteItemData);
            return favoriteItemData;
        }

        public void Delete(long id, FavoriteType type)
        {
            // Matches the object id, the type and the request's user, so RequestInformation must
            // be set. Other users' favorites of the same object stay.
            Favorites.RemoveAll(f => f.ObjectId == id && f.ObjectType == type && f.UserId == RequestInformation.UserId);
        }

        public FavoriteItemData GetItem(long id, FavoriteType type)
        {
            // A copy of the first match, or null when this user has no such favorite.
            return Favorites.Where(f => f.ObjectId == id && f.ObjectType == type && f.UserId == RequestInformation.UserId).Select(Copy).FirstOrDefault();
        }

        public List<FavoriteItemData> GetList(FavoriteItemCriteria criteria)
        {
            return Favorites.Select(Copy).ToList();
        }

        public List<FavoriteItemData> GetListRef(ref FavoriteItemCriteria criteria)
        {
            return GetList(criteria);
        }

        private static FavoriteItemData Copy(FavoriteItemData f)
        {
            // All five stored fields are copied, so the copy shares nothing with the stored item.
            return new FavoriteItemData { Id = f.Id, UserId = f.UserId, ObjectId = f.ObjectId, ObjectType = f.ObjectType, TaxonomyId = f.TaxonomyId };
        }
    }

    /// <summary>The users' notification settings in memory (the site keeps them in SQL Server).</summary>
    public class InMemoryNotificationSettings : IUserNotificationSetting
    {
        public static readonly List<UserNotificationSettingData> Settings = new List<UserNotificationSettingData>();

        public EkRequestInformation RequestInformation { get; set; }

        public UserNotificationSettingData Add(UserNotificationSettingData userSettingData)
        {
            Settings.Add(Copy(userSettingData));
            return userSettingData;
        }

        public UserNotificationSettingData Update(UserNotificationSettingData userSettingData)
        {
            // An unknown Id throws ArgumentOutOfRangeException, and a copy is stored.
            Settings[Settings.FindIndex(s => s.Id == userSettingData.Id)] = Copy(userSettingData);
            return userSettingData;
        }

        public void Delete(long id)
        {
            Settings.RemoveAll(s => s.Id == id);
        }

        public UserNotificationSettingData GetItem(long id)
        {
            return Settings.Where(s => s.Id == id).Select(Copy).FirstOrDefault();
        }

        public List<UserNotificationSettingData> GetList(Criteria<UserNotificationSettingProperty> criteria)
        {
            return Settings.Select(Copy).ToList();
        }

        public List<UserNotificationSettingData> GetListRef(ref UserNotificationSettingCriteria criteria)
        {
            return GetList(criteria);
        }

        public bool VerifyValidationCode(long userSettingId, string verificationCode)
        {
            throw new NotSupportedException();
        }

        private static UserNotificationSettingData Copy(UserNotificationSettingData s)
        {
            // The copy keeps the id, user, agent and IsEnabled; no other field is carried over.
            return new UserNotificationSettingData(s.Id, s.UserId, s.AgentId) { IsEnabled = s.IsEnabled };
        }
    }

    /// <summary>The DxH connections in memory (the site keeps them in SQL Server).</summary>
    public class InMemoryDxHConnections : IDxHConnection
    {
        public static readonly List<DxHConnectionData> Connections = new List<DxHConnectionData>();

        public EkRequestInformation RequestInformation { get; set; }

        public DxHConnectionData Add(DxHConnectionData dxhConnectionData)
        {
            Connections.Add(Copy(dxhConnectionData));
            return dxhConnectionData;
        }

        public DxHConnectionData Update(DxHConnectionData dxhConnectionData)
        {
            Connections[Connections.FindIndex(c => c.Id == dxhConnectionData.Id)] = Copy(dxhConnectionData);
            return dxhConnectionData;
        }

        public void Delete(long id)
        {
            Connections.RemoveAll(c => c.Id == id);
        }

        public DxHConnectionData GetItem(long id)
        {
            // A copy of the first connection with the id, or null when there is none.
            return Connections.Where(c => c.Id == id).Select(Copy).FirstOrDefault();
        }

        public List<DxHConnectionData> GetList(DxHConnectionCriteria criteria)
        {
            return Connections.Select(Copy).ToList();
        }

        public List<DxHConnectionData> GetListRef(ref DxHConnectionCriteria criteria)
        {
            return GetList(criteria);
        }

        private static DxHConnectionData Copy(DxHConnectionData c)
        {
            // Only the id and name are carried over.
            return new DxHConnectionData { Id = c.Id, ConnectionName = c.ConnectionName };
        }
    }
}
