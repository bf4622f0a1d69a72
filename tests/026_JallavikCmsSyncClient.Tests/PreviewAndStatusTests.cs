/*
 * Checks two client paths that turn service data into screen data:
 * BaseSyncPreviewHelper.PopulateSyncPreviewData, reached through an empty subclass, and
 * Profile.ClearStatus run against a status file saved beforehand. Changes builds a one-table
 * DataSet with the content columns that a database change row carries. The status test works in a
 * unique temp folder, and its finally block removes that folder even when an assertion fails.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using Jallavik.FileSync.Common;
using Xunit;

namespace Jallavik.Cms.Sync.Client.Tests
{
    /// <summary>Previews and status entries, as the client turns the service's answers into what the screens show.</summary>
    public class PreviewAndStatusTests
    {
        /// <summary>
        /// An empty subclass, so the test can create an instance and call the base helper's code.
        /// </summary>
        private class PreviewHelper : BaseSyncPreviewHelper
        {
        }

        private static DataSet Changes(params object[][] rows)
        {
            var table = new DataTable();
            // Columns are added without a type, so they are string columns and the row values are
            // stored as strings.
            foreach (string column in new[] { "content_id", "content_language", "folder_id", "content_title", "last_edit_fname", "last_edit_lname", "last_edit_date", "content_status" })
            {
                table.Columns.Add(column);
            }
            foreach (object[] row in rows)
            {
                table.Rows.Add(row);
            }
            var set = new DataSet();
            set.Tables.Add(table);
            return set;
        }

        [Fact]
        public void A_preview_shows_the_peers_file_changes_as_local_and_each_content_change_once()
        {
            var state = new SyncPreviewState
            {
                RemoteProviderFileChanges = new Dictionary<string, string> { { "a.aspx", "New" } },
                LocalProviderFileChanges = new Dictionary<string, string> { { "b.css", "Delete" } },
                LocalProviderDBChanges = new List<DataSet>
                {
                    Changes(new object[] { 5, 1033, 2, "Home", "Ann", "Lee", "2024-01-02", "A" },
                            new object[] { 5, 1033, 2, "Home", "Ann", "Lee", "2024-01-03", "A" },
                            new object[] { 6, 1033, 2, "About", "Ann", "Lee", "2024-01-03", "A" }),
                },
            };
            var data = new SyncPreviewData();

            new PreviewHelper().PopulateSyncPreviewData(data, state);

            // The peer's file changes appear under LocalChanges and the local provider's changes
            // under RemoteChanges.
            Assert.Equal("a.aspx", data.LocalChanges.fileChanges[0].FileName);
            Assert.Equal(FileChangeType.New, data.LocalChanges.fileChanges[0].FileChangeType);
            Assert.Equal(FileChangeType.Delete, data.RemoteChanges.fileChanges[0].FileChangeType);
            // Two rows for content 5 with different edit dates collapse into one entry, leaving
            // IDs 5 and 6.
            Assert.Equal(new long[] { 5, 6 }, data.LocalChanges.databaseChanges.ConvertAll(c => c.ID));
            // No remote database changes were given, and the list stays null instead of empty.
            Assert.Null(data.RemoteChanges.databaseChanges);
        }

        [Fact]
        public void Clearing_a_profiles_status_empties_what_the_service_recorded_for_it()
        {
            string sitePath = Path.Combine(Path.GetTempPath(), "p026-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sitePath);
            try
            {
                var recorded = new SyncStatusInfoList();
                recorded.Add(new SyncStatusInfo { StatusCode = "SyncStarted", StatusType = StatusType.Information, DateCreated = DateTime.UtcNow });
                // Saved under "41", the same id given to the profile below, so ClearStatus finds
                // this file.
                recorded.Save(sitePath, "41");
                // ClearStatus locates the file through the parent relationship's local SitePath.
                var relationship = new Relationship { LocalSite = new SiteConfiguration { SitePath = sitePath } };
                Profile profile = relationship.AddProfile(true);
                profile.Id = 41;

                profile.ClearStatus();

                string statusFile = SyncStatusInfoListPersister.MakeStatusFilepath(sitePath, "41");
                // The file still exists after clearing, but it holds no entries.
                Assert.Empty(System.Xml.Linq.XDocument.Load(statusFile).Descendants("SyncStatusInfo"));
            }
            finally
            {
                Directory.Delete(sitePath, true);
            }
        }
    }
}
