/*
 * Runs the restore, files and history presenters and the shared presenter base against one View
 * that records every call made to it. Store, a RealProxy for ISyncDataProvider, answers the
 * client's data lookups from dictionaries each test fills. The constructor plants Store's
 * transparent proxy into DataProviderFactory's private static `_provider` field by reflection, so
 * the presenters' lookups reach those dictionaries. Dispose clears the field and deletes the
 * per-test temporary site folder. Write creates real files in that folder and StoreRelationship
 * registers a relationship whose local site is that folder, so the file trees the presenters build
 * come from disk.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using Jallavik.Cms.Sync.Client;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;
using Xunit;

namespace Jallavik.Cms.Sync.Presenters.Tests
{
    /// <summary>
    /// The sync screens' presenters over the client, with the client's store (SQL Server, which does
    /// not run here) answered from memory; the client's own code does the rest.
    /// </summary>
    public class PresenterTests : IDisposable
    {
        /// <summary>The client's data provider, answering the lookups the screens make from what a test stored.</summary>
        private class Store : RealProxy
        {
            /// <summary>
            /// Keyed by id; GetRelationship answers null for an id that is absent, which the
            /// restore screen reports as its not-found error.
            /// </summary>
            public readonly Dictionary<long, Relationship> Relationships = new Dictionary<long, Relationship>();
            public readonly Dictionary<long, Profile> Profiles = new Dictionary<long, Profile>();
            /// <summary>
            /// A test may replace the whole list; GetHistoryData hands back this same instance,
            /// which the history test checks with Assert.Same.
            /// </summary>
            public List<SyncHistoryData> History = new List<SyncHistoryData>();

            /// <summary>
            /// Passing the interface type lets the transparent proxy be cast to ISyncDataProvider,
            /// with every call on it routed to Invoke.
            /// </summary>
            public Store() : base(typeof(ISyncDataProvider)) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                // The first argument is taken as the lookup id; the casts to long in the first two
                // branches need it to be a boxed long.
                object id = call.ArgCount > 0 ? call.GetArg(0) : null;
                switch (call.MethodName)
                {
                    case "GetRelationship": return Answer(Relationships.TryGetValue((long)id, out var r) ? r : null, call);
                    case "GetProfile": return Answer(Profiles.TryGetValue((long)id, out var p) ? p : null, call);
                    case "GetHistoryData": return Answer(History, call);
                    case "GetExternalArgs": return Answer(null, call);
                    // Any other provider method throws, so a presenter that reaches an unexpected
                    // lookup fails the test instead of getting a default.
                    default: throw new NotSupportedException(call.MethodName);
                }
            }

            private static IMessage Answer(object value, IMethodCallMessage call)
            {
                // No out arguments are returned; value becomes the return value of the interface
                // method that was called.
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// One instance serves every presenter because it implements all four view interfaces; each
        /// display method only stores what it was given.
        /// </summary>
        private class View : ISyncRestoreView, ISyncFilesView, ISyncHistoryView, ISyncProfileView
        {
            public readonly List<string> Errors = new List<string>();
            /// <summary>
            /// Counts Bind calls, so a test can see that a failed load binds nothing further.
            /// </summary>
            public int Bound;
            public FileSyncNode Files { get; set; }
            public Profile Data { get; set; }
            public ContentNode PackageContent { get; set; }
            public List<ScopeConfiguration> ScopeConfigs { get; set; }
            public List<SyncHistoryData> List;
            public SyncHistoryData Log;
            /// <summary>
            /// Stays null until DisplayResolved runs, so a reported zero differs from no report.
            /// </summary>
            public long? Resolved;
            public void DisplayError(string message) { Errors.Add(message); }
            public void Bind() { Bound++; }
            public void DisplayList(List<SyncHistoryData> logs) { List = logs; }
            public void DisplayLog(SyncHistoryData log) { Log = log; }
            public void DisplayResolved(long resultCount) { Resolved = resultCount; }
        }

        private static readonly FieldInfo Provider = typeof(DataProviderFactory).GetField("_provider", BindingFlags.NonPublic | BindingFlags.Static);
        private readonly Store _store = new Store();
        private readonly View _view = new View();
        /// <summary>
        /// A GUID in "N" form gives each test instance its own folder name.
        /// </summary>
        private readonly string _site = Path.Combine(Path.GetTempPath(), "p025-" + Guid.NewGuid().ToString("N"));

        public PresenterTests()
        {
            // xUnit builds a new instance for each test, so each test installs its own store
            // before it runs.
            Provider.SetValue(null, _store.GetTransparentProxy());
        }

        public void Dispose()
        {
            // Reset so no later code reaches this test's store through the static field.
            Provider.SetValue(null, null);
            if (Directory.Exists(_site)) Directory.Delete(_site, true);
        }

        private void Write(string relativePath)
        {
            string path = Path.Combine(_site, relativePath);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            // Only the file's existence and path matter to the listings, not its content.
            File.WriteAllText(path, "x");
        }

        private Relationship StoreRelationship(long id)
        {
            // The local SitePath is the test folder, so the presenters list the files that Write
            // created.
            var relationship = new Relationship
            {
                Id = id,
                LocalSite = new SiteConfiguration { SitePath = _site, ConnectionString = LegacySyncConfig.ConnectionString, ServiceEndpoint = "http://127.0.0.1:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc" },
                RemoteSite = new SiteConfiguration { ServiceEndpoint = "http://remote:8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc" },
            };
            _store.Relationships[id] = relationship;
            return relationship;
        }

        [Fact]
        public void The_restore_screen_shows_a_relationships_assets_under_one_root_and_says_when_it_is_gone()
        {
            Write("assets/a.jpg");
            Write("assets/docs/b.pdf");
            Write("page.aspx");
            StoreRelationship(3);
            var presenter = new SyncRestorePresenter(_view);

            presenter.InitializeView(3);

            Assert.Empty(_view.Errors);
            Assert.Equal("/", _view.Files.Name);
            Assert.True(_view.Files.IsDirectory);
            // page.aspx sits outside assets and is left out; the folder "docs" is listed before
            // the file "a.jpg".
            Assert.Equal(new[] { "docs", "a.jpg" }, _view.Files.Nodes.Select(n => Path.GetFileName(n.Path)));
            Assert.Equal("b.pdf", Path.GetFileName(_view.Files.Nodes[0].Nodes.Single().Path));
            Assert.Equal(1, _view.Bound);

            // Id 4 was never stored: the error is recorded and Bound stays at 1.
            presenter.InitializeView(4);

            Assert.Equal(new[] { "Relationship not found." }, _view.Errors);
            Assert.Equal(1, _view.Bound);
        }

        [Fact]
        public void The_files_screen_lists_what_a_profile_would_sync_and_opens_its_folders()
        {
            Write("default.aspx");
            Write("log.txt");
            Write("sub/page.aspx");
            // AddProfile(true) gives the profile a parent whose local site is the test folder.
            Profile profile = StoreRelationship(3).AddProfile(true);
            profile.Id = 8;
            _store.Profiles[8] = profile;
            var presenter = new SyncFilesPresenter(_view);

            presenter.InitializeView(8);

            Assert.Same(profile, _view.Data);
            // log.txt is not listed; names are sorted so the check does not depend on listing
            // order.
            Assert.Equal(new[] { "default.aspx", "sub" }, _view.Files.Nodes.Select(n => n.Name).OrderBy(n => n));
            // Only the top level is filled in on load; GetFiles opens a folder's contents when
            // asked.
            Assert.Null(_view.Files.Nodes.Single(n => n.IsDirectory).Nodes);
            Assert.Equal(new[] { "page.aspx" }, presenter.GetFiles(Path.Combine(_site, "sub")).Nodes.Select(n => n.Name));

            // The stored relationship has no local site: the screen reports the failure instead of throwing.
            _store.Profiles[9] = new Relationship().AddProfile(true);
            presenter.InitializeView(9);
            Assert.Equal(new[] { "Unknown error" }, _view.Errors);
        }

        [Fact]
        public void The_history_screen_lists_the_runs_shows_one_and_reads_its_conflicts()
        {
            var rows = new ConflictRowList();
            rows.Add(new ConflictRow { TableName = "content", Type = "LocalUpdateRemoteUpdate", Stage = "Apply" });
            // The conflict rows are serialized into the run, which is where GetConflictMessage
            // reads them.
            var run = new SyncHistoryData { LogId = 5, SyncScopeConflict = Serializer.Serialize(rows) };
            _store.History = new List<SyncHistoryData> { new SyncHistoryData { LogId = 4 }, run };
            var presenter = new SyncHistoryPresenter(_view);

            presenter.Initialize();
            presenter.ShowLog(5);

            Assert.Same(_store.History, _view.List);
            Assert.Same(run, _view.Log);
            Assert.Equal("Table content: LocalUpdateRemoteUpdate conflict during Apply", presenter.GetConflictMessage(run).Trim());
            // A run without conflict data and a null run both give no message.
            Assert.Null(presenter.GetConflictMessage(_store.History[0]));
            Assert.Null(presenter.GetConflictMessage(null));

            // An id that is not in the history displays null.
            presenter.ShowLog(6);
            Assert.Null(_view.Log);
        }

        [Fact]
        public void Resolving_the_conflicts_of_a_profile_that_is_gone_resolves_none()
        {
            // Profile 12 is not stored, so the presenter reports a count of zero.
            new SyncHistoryPresenter(_view).ResolveConflictData(12);

            Assert.Equal(0L, _view.Resolved);
        }

        [Fact]
        public void A_profile_without_its_relationship_is_not_deleted_and_the_screen_says_why()
        {
            // A Profile built directly, not through AddProfile, has no parent relationship.
            new SyncPresenterBase(_view).DeleteProfile(new Profile { Id = 8 });

            Assert.Equal(new[] { "Cannot delete a profile without a parent relationship." }, _view.Errors);
        }
    }
}
