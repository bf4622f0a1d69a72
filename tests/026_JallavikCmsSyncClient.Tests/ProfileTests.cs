/*
 * Exercises the client's profile model without SQL Server: file filtering against a temp folder,
 * rebuilding a profile from a scheduler row through SyncDataProvider.GetProfile, translation into
 * the SyncProfileActions sent to the service, default-profile handling, schedule rules, restorable
 * assets and connection-string parsing. Test data comes from File, Site and NewRelationship; File
 * writes under a per-instance folder that Dispose removes. The trigger-action test is a round
 * trip: the profile is written with ToScheduleInfo and LegacyDataParser.GetTriggerAction and read
 * back by GetProfile, so the writer and the reader must agree.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using Jallavik.FileSync.Common;
using Xunit;

namespace Jallavik.Cms.Sync.Client.Tests
{
    using SyncDirection = Jallavik.FileSync.Common.SyncDirection;

    /// <summary>Relationships, profiles and their schedules, as the client keeps and sends them, without SQL Server.</summary>
    public class ProfileTests : IDisposable
    {
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "p026-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            if (Directory.Exists(_folder)) Directory.Delete(_folder, true);
        }

        /// <summary>
        /// Inside this class the name File refers to this helper, so its body calls System.IO.File
        /// in full.
        /// </summary>
        private string File(string relativePath)
        {
            string path = Path.Combine(_folder, relativePath);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            System.IO.File.WriteAllText(path, "x");
            return path;
        }

        /// <summary>
        /// Each setting is derived from the name, so Site("local") yields the connection string
        /// "server=local;database=cms" checked later.
        /// </summary>
        private static SiteConfiguration Site(string name)
        {
            return new SiteConfiguration
            {
                Address = name,
                ConnectionString = "server=" + name + ";database=cms",
                ServiceEndpoint = "http://" + name + ":8732/Jallavik.Sync.SyncServices/SiteCommunicationService2.svc",
                SitePath = "/sites/" + name,
                AssetsPath = "/sites/" + name + "/assets",
                SiteUrl = "http://" + name + "/",
            };
        }

        private static Relationship NewRelationship()
        {
            // The 7 set here comes back as RemoteScheduleId in the translation test.
            return new Relationship { LocalSite = Site("local"), RemoteSite = Site("remote"), RemoteRelationshipId = 7 };
        }

        private static List<string> Names(FileSyncNode node)
        {
            return node.Nodes.Select(n => n.Name).OrderBy(n => n).ToList();
        }

        [Fact]
        public void A_profile_lists_the_files_it_would_sync_leaving_out_what_sync_never_copies()
        {
            File("default.aspx"); File("site.css"); File("log.txt"); File("web.config");
            File("bin/app.dll"); File("assets/1.jpg"); File("sub/page.aspx"); File("other/page.aspx");
            var profile = new Profile { Filters = new Filter { Type = FilterType.Include, Files = new List<string> { "*.aspx" }, Directories = new List<string> { "sub" } } };

            // With true, subfolder contents are filled in; with false, as the next test shows,
            // each folder's Nodes stays null.
            FileSyncNode top = profile.GetSynchronizableFiles(_folder, true);

            // The include filter keeps *.aspx files and the folder "sub"; site.css, log.txt,
            // web.config, bin, assets and other are all left out.
            Assert.Equal(new[] { "default.aspx", "sub" }, Names(top));
            Assert.Equal(new[] { "page.aspx" }, Names(top.Nodes.Single(n => n.IsDirectory)));
        }

        [Fact]
        public void Exclude_filters_drop_their_matches_and_binaries_come_only_when_asked()
        {
            // b.ASPX.bak matches the *.bak exclusion; bin is listed only because
            // SynchronizeBinaries is set.
            File("a.aspx"); File("b.ASPX.bak"); File("bin/app.dll"); File("sub/c.aspx");
            var profile = new Profile { SynchronizeBinaries = true, Filters = new Filter { Type = FilterType.Exclude, Files = new List<string> { "*.bak" } } };

            FileSyncNode top = profile.GetSynchronizableFiles(_folder, false);

            Assert.Equal(new[] { "a.aspx", "bin", "sub" }, Names(top));
            Assert.All(top.Nodes.Where(n => n.IsDirectory), n => Assert.Null(n.Nodes));
            // A folder that does not exist gives null, not an empty node.
            Assert.Null(profile.GetSynchronizableFiles(Path.Combine(_folder, "missing"), true));
        }

        [Fact]
        public void A_profile_reads_back_from_its_stored_trigger_action_as_it_was_saved()
        {
            Relationship relationship = NewRelationship();
            Profile profile = relationship.AddProfile(true);
            profile.Name = "nightly";
            profile.Direction = SyncClientSyncDirection.Up;
            profile.SynchronizeDatabase = true;
            profile.SynchronizeTemplates = true;
            profile.SynchronizeBinaries = true;
            profile.SynchronizeAssets = true;
            profile.SynchronizeUGC = true;
            profile.Scope = new List<SyncDBScope> { SyncDBScope.ASSETS_ONLY, SyncDBScope.content };
            profile.Filters = new Filter { Type = FilterType.Exclude, Files = new List<string> { "*.log", "*.tmp" } };
            // For a weekly schedule the day's number becomes Frequency: Wednesday is 3, which the
            // read-back asserts as "3".
            profile.Schedule = ScheduleFactory.Create(ScheduleInterval.Weekly);
            ((WeeklySchedule)profile.Schedule).Day = DayOfWeek.Wednesday;

            // The scheduler row SyncDataProvider writes: the profile's columns and its serialized trigger action.
            var row = new DataTable();
            // The scheduler table's column names; the ordinals below map each field to its
            // position in this row.
            foreach (string column in new[] { "parentsyncid", "scheduleid", "schedulename", "scheduledesc", "starttime", "utc", "lastruntime", "nextruntime", "lastrunresult", "triggerinterval", "triggerfrequency", "triggeraction", "status", "date_created", "date_modified", "server_type", "external_args", "CmsPackageId" })
            {
                row.Columns.Add(column);
            }
            // The interval column holds the recurrence enum's value as a one-character string, and
            // the action column holds the profile's serialized ScheduleInfo.
            row.Rows.Add(3, 12, profile.Name, "", profile.Schedule.StartTime, true, DBNull.Value, DBNull.Value, DBNull.Value,
                ((char)(int)profile.Schedule.Recurrence).ToString(), profile.Schedule.Frequency,
                LegacyDataParser.GetTriggerAction(profile.ToScheduleInfo()), (int)ProfileStatus.Active, DateTime.UtcNow, DateTime.UtcNow, 0, DBNull.Value, DBNull.Value);
            var ordinals = new SyncDataProvider.SchedulerTableOrdinals
            {
                ParentIdColumn = 0, IdColumn = 1, NameColumn = 2, DescColumn = 3, StartTimeColumn = 4, UtcColumn = 5, LastRunTimeColumn = 6,
                NextRunTimeColumn = 7, LastRunResultColumn = 8, TriggerIntervalColumn = 9, TriggerFrequencyColumn = 10, TriggerActionColumn = 11,
                StatusColumn = 12, DateCreatedColumn = 13, DateModifiedColumn = 14, ServerTypeColumn = 15, ExternalArgsColumn = 16, PackageIdColumn = 17,
            };
            Profile read;
            using (IDataReader reader = row.CreateDataReader())
            {
                reader.Read();
                // Null here, with the trigger action in the row; the next test passes a
                // ScheduleInfo and leaves the column DBNull.
                read = new SyncDataProvider().GetProfile(reader, ordinals, null);
            }

            Assert.Equal(12, read.Id);
            Assert.Equal(SyncClientSyncDirection.Up, read.Direction);
            Assert.True(read.SynchronizeDatabase && read.SynchronizeTemplates && read.SynchronizeBinaries && read.SynchronizeAssets && read.SynchronizeUGC);
            // Flags the saved profile never set come back false.
            Assert.False(read.SynchronizePrivateAssets || read.SynchronizeWorkarea || read.SynchronizePackage);
            // The scopes come back in the order they were saved.
            Assert.Equal(new List<SyncDBScope> { SyncDBScope.ASSETS_ONLY, SyncDBScope.content }, read.Scope);
            Assert.Equal(FilterType.Exclude, read.Filters.Type);
            Assert.Equal(new[] { "*.log", "*.tmp" }, read.Filters.Files);
            Assert.IsType<WeeklySchedule>(read.Schedule);
            Assert.Equal("3", read.Schedule.Frequency);
            Assert.Equal(ProfileStatus.Active, read.Status);
        }

        [Fact]
        public void A_profile_syncing_only_templates_reads_back_from_a_trigger_action_without_extended_items()
        {
            // HasExtendedValue is the string form of true, and the only sync item is "templates".
            var triggerAction = new ScheduleInfo { HasExtendedValue = bool.TrueString, SyncItems = new[] { new ScheduleInfoItem { Value = "templates" } } };
            var row = new DataTable();
            row.Columns.Add("triggeraction");
            row.Rows.Add(DBNull.Value);
            Profile read;
            using (IDataReader reader = row.CreateDataReader())
            {
                reader.Read();
                read = new SyncDataProvider().GetProfile(reader, new SyncDataProvider.SchedulerTableOrdinals(), triggerAction);
            }

            Assert.True(read.SynchronizeTemplates);
            Assert.False(read.SynchronizeDatabase || read.SynchronizeAssets);
        }

        [Fact]
        public void What_the_client_sends_the_service_follows_the_profiles_direction_policy_and_sites()
        {
            Relationship relationship = NewRelationship();
            // With the address cleared, the translated RemoteServerName is still "remote", so it
            // comes from the site's other settings.
            relationship.RemoteSite.Address = null;
            Profile profile = relationship.AddProfile(true);
            profile.Filters = new Filter { Type = FilterType.Include, Files = new List<string> { "*.aspx" } };

            var sent = new Dictionary<SyncClientSyncDirection, SyncProfileActions>();
            foreach (var direction in new[] { SyncClientSyncDirection.Up, SyncClientSyncDirection.PassiveDown, SyncClientSyncDirection.Down })
            {
                profile.Direction = direction;
                // Sets the profile's policy from its direction before translation copies it: Up
                // gives LocalWins and Down gives RemoteWins.
                ConflictResolutionResolver.SetConflictResolutionPolicy(profile);
                sent[direction] = new SyncProfileActions();
                ProfileTranslator.TranslateToProfileActions(sent[direction], profile);
            }

            // Up maps to LocalOnly, PassiveDown to RemoteOnly and Down to Both.
            Assert.Equal(SyncDirection.LocalOnly, sent[SyncClientSyncDirection.Up].SyncDirection);
            Assert.Equal(ConflictResolution.LocalWins, sent[SyncClientSyncDirection.Up].ConflictResolutionPolicy);
            Assert.Equal(SyncDirection.RemoteOnly, sent[SyncClientSyncDirection.PassiveDown].SyncDirection);
            Assert.Equal(SyncDirection.Both, sent[SyncClientSyncDirection.Down].SyncDirection);
            Assert.Equal(ConflictResolution.RemoteWins, sent[SyncClientSyncDirection.Down].ConflictResolutionPolicy);
            SyncProfileActions actions = sent[SyncClientSyncDirection.Down];
            Assert.Equal("remote", actions.RemoteServerName);
            Assert.Equal(7, actions.RemoteScheduleId);
            Assert.Equal("server=local;database=cms", actions.LocalSiteConnString);
            Assert.Equal(new[] { "*.aspx" }, actions.ScopeFilter.FileNameIncludes);
        }

        [Fact]
        public void New_profiles_take_the_default_profiles_direction_and_a_new_default_replaces_the_old()
        {
            Relationship relationship = NewRelationship();
            // The first default profile starts Bidirectional with RemoteAlwaysWins.
            Profile first = relationship.AddProfile(true);
            Assert.Equal(SyncClientSyncDirection.Bidirectional, first.Direction);
            Assert.Equal(CmsConflictResolutionPolicy.RemoteAlwaysWins, first.ConflictResolution);
            first.Direction = SyncClientSyncDirection.Up;
            first.ConflictResolution = CmsConflictResolutionPolicy.SiteAWins;

            // A non-default profile copies the current default's direction and policy, here Up and
            // SiteAWins.
            Profile second = relationship.AddProfile();
            // Adding a default profile replaces the previous one, which then reports IsDefault
            // false.
            Profile third = relationship.AddProfile(true);

            Assert.Equal(SyncClientSyncDirection.Up, second.Direction);
            Assert.Equal(CmsConflictResolutionPolicy.SiteAWins, second.ConflictResolution);
            Assert.Same(third, relationship.DefaultProfile);
            Assert.False(first.IsDefault);
            Assert.Same(relationship, second.Parent);
            Assert.Equal(ScheduleInterval.Never, second.Schedule.Recurrence);
        }

        [Fact]
        public void Schedules_keep_their_frequency_with_the_day_and_refuse_times_out_of_range()
        {
            var weekly = (WeeklySchedule)ScheduleFactory.Create(ScheduleInterval.Weekly);
            weekly.Day = DayOfWeek.Saturday;
            var monthly = (MonthlySchedule)ScheduleFactory.Create(ScheduleInterval.Monthly);
            // Setting Day to 15 moves the start's day to 15 and keeps 06:30; the later Frequency
            // "2" is not kept, and Frequency reads "15".
            monthly.StartTime = new DateTime(2024, 1, 10, 6, 30, 0);
            monthly.Day = 15;
            monthly.Frequency = "2";

            Assert.Equal("6", weekly.Frequency);
            Assert.Equal(ScheduleInterval.Weekly, weekly.Recurrence);
            Assert.Equal("15", monthly.Frequency);
            Assert.Equal(new DateTime(2024, 1, 15, 6, 30, 0), monthly.StartTime);
            // A new hourly schedule starts at frequency "1:0".
            Assert.Equal("1:0", ScheduleFactory.Create(ScheduleInterval.Hourly).Frequency);
            // OnDemand gives the base Schedule type, not a subclass.
            Assert.Equal(typeof(Schedule), ScheduleFactory.Create(ScheduleInterval.OnDemand).GetType());
            // Hour 24 and Minute 60 are rejected, and so is the unknown interval 'X'.
            Assert.Throws<ArgumentException>(() => ((DailySchedule)ScheduleFactory.Create(ScheduleInterval.Daily)).Hour = 24);
            Assert.Throws<ArgumentException>(() => ((HourlySchedule)ScheduleFactory.Create(ScheduleInterval.Hourly)).Minute = 60);
            Assert.Throws<ArgumentException>(() => ScheduleFactory.Create((ScheduleInterval)'X'));
        }

        [Fact]
        public void Restorable_files_are_the_assets_tree_with_folders_holding_their_files()
        {
            File("assets/a.jpg");
            File("assets/2024/b.jpg");
            Relationship relationship = NewRelationship();
            relationship.LocalSite.SitePath = _folder;

            List<FileSyncNode> files = relationship.GetRestorableFiles();

            // The subfolder comes first and holds b.jpg; a.jpg follows at the top level.
            Assert.True(files[0].IsDirectory);
            Assert.EndsWith("b.jpg", files[0].Nodes.Single().Path);
            Assert.EndsWith("a.jpg", files[1].Path);
            relationship.LocalSite.SitePath = Path.Combine(_folder, "none");
            // A site path that does not exist gives an empty list, where GetSynchronizableFiles
            // gives null.
            Assert.Empty(relationship.GetRestorableFiles());
        }

        [Fact]
        public void A_site_connection_is_read_from_either_form_of_connection_string()
        {
            var site = new SiteConfiguration { ConnectionString = "server=db1;database=cms;integrated security=true" };
            ConnectionInfo first = site.Connection;
            Assert.Equal("db1", first.ServerName);
            Assert.Equal("cms", first.DatabaseName);
            Assert.True(first.IntegratedSecurity);
            // A second read returns the same parsed instance.
            Assert.Same(first, site.Connection);

            // Changing the string gives a fresh parse; the Data Source / Initial Catalog form with
            // a user id reads as not integrated security.
            site.ConnectionString = "Data Source=db2;Initial Catalog=cms2;User ID=sa;Password=p";
            Assert.Equal("db2", site.Connection.ServerName);
            Assert.Equal("cms2", site.Connection.DatabaseName);
            Assert.False(site.Connection.IntegratedSecurity);
        }
    }
}
