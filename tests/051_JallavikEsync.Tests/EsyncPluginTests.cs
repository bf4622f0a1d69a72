using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Jallavik.Cms;
using Jallavik.Cms.CoreService;
using Jallavik.Cms.Extensibility;
using Xunit;

namespace JallavikEsync.Tests
{
    /// <summary>
    /// Points Mono's event log at a folder of its own (MONO_EVENTLOG_TYPE=local:path, as start.sh
    /// does for the site); the variable is the process's, so a domain created later shares it.
    /// </summary>
    public sealed class EventLogFixture : IDisposable
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "051-eventlog-" + Guid.NewGuid().ToString("N"));

        public EventLogFixture()
        {
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + this.Folder);
        }

        public string[] Messages()
        {
            if (!EventLog.Exists("Application"))
            {
                return new string[0];
            }
            using (EventLog log = new EventLog("Application"))
            {
                return log.Entries.Cast<EventLogEntry>().Where(e => e.Source == "Application" && e.EntryType == EventLogEntryType.Information).Select(e => e.Message).ToArray();
            }
        }

        public void Dispose()
        {
            if (Directory.Exists(this.Folder))
            {
                Directory.Delete(this.Folder, true);
            }
        }
    }

    [CollectionDefinition("EventLog")]
    public class EventLogCollection : ICollectionFixture<EventLogFixture>
    {
    }

    /// <summary>
    /// Builds 019's strategy list in a domain configured by 029's Web.config, as the site is; the
    /// parts that the site's container names load from their build folders, as the site's bin holds them all.
    /// </summary>
    public class SiteESyncStrategies : MarshalByRefObject
    {
        public SiteESyncStrategies()
        {
            string root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
            Jallavik.Cms.Tests.BuiltParts.Find(root, "Debug");
        }

        /// <summary>
        /// The list's types; the sample plug-in in it is told that a local eSync run completed.
        /// A failure comes back as its text: Unity's exceptions do not cross domains.
        /// </summary>
        public string[] RunCompleteFromLocal()
        {
            try
            {
                var strategies = ObjectFactory.GetStrategyList<ESyncNotificationStrategy>("ESyncNotification");
                strategies.Single(s => s.GetType().FullName == "JallavikEsync.JallavikEsyncTest").OnAfterESyncRunCompleteFromLocal(new SyncSpecificDetails(), new SyncProfile());
                return strategies.Select(s => s.GetType().FullName).ToArray();
            }
            catch (Exception e)
            {
                throw new InvalidOperationException(e.ToString());
            }
        }
    }

    [Collection("EventLog")]
    public class EsyncPluginTests
    {
        private readonly EventLogFixture eventLog;

        public EsyncPluginTests(EventLogFixture eventLog)
        {
            this.eventLog = eventLog;
        }

        [Fact]
        public void TheSiteListForESyncEventsHoldsThePluginWhichLogsACompletedRun()
        {
            string baseDirectory = AppDomain.CurrentDomain.BaseDirectory;
            string webConfig = Path.GetFullPath(Path.Combine(baseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"));
            // The domain stays until the process ends: Mono 6.8 may crash unloading a domain whose timers still run.
            AppDomain site = AppDomain.CreateDomain("site", null, new AppDomainSetup { ApplicationBase = baseDirectory, ConfigurationFile = webConfig });
            var lists = (SiteESyncStrategies)site.CreateInstanceAndUnwrap(typeof(SiteESyncStrategies).Assembly.FullName, typeof(SiteESyncStrategies).FullName);
            int before = this.eventLog.Messages().Length;

            // The built-in search strategy comes first, then the plug-in that the objectFactory section adds.
            Assert.Equal(new[] { "Jallavik.Sync.Search.Strategies.ESyncSearchStrategy", "JallavikEsync.JallavikEsyncTest" }, lists.RunCompleteFromLocal());
            Assert.Equal("ESyncStrategy.NexusSync - OnAfterESyncRunCompleteFromLocal", this.eventLog.Messages().Skip(before).Single());
        }

        [Fact]
        public void LocalCompletionsErrorsAndDatabaseProgressAreLoggedRunErrorsAndPeerProgressAreNot()
        {
            var plugin = (ESyncNotificationStrategy)Activator.CreateInstance(Type.GetType("JallavikEsync.JallavikEsyncTest, JallavikEsync", true));
            var profile = new SyncProfile();
            int before = this.eventLog.Messages().Length;

            plugin.OnAfterDatabaseSyncRunCompleteFromLocal(profile);
            plugin.OnAfterDatabaseSyncRunErrorFromLocal(new InvalidOperationException(), profile);
            plugin.OnLocalDatabaseSyncProgress(new DatabaseSyncProgress(), profile);
            plugin.OnAfterESyncRunErrorFromLocal(new InvalidOperationException(), new SyncSpecificDetails(), profile);
            plugin.OnPeerDatabaseSyncProgress(new DatabaseSyncProgress(), profile);
            plugin.OnAfterESyncRunCompleteFromLocal(new SyncSpecificDetails(), profile);

            Assert.Equal(new[]
            {
                "ESyncStrategy.NexusSync - OnAfterDatabaseSyncRunCompleteFromLocal",
                "ESyncStrategy.NexusSync - OnAfterDatabaseSyncRunErrorFromLocal",
                "ESyncStrategy.NexusSync - OnLocalDatabaseSyncProgress",
                "ESyncStrategy.NexusSync - OnAfterESyncRunCompleteFromLocal",
            }, this.eventLog.Messages().Skip(before));
        }
    }
}
