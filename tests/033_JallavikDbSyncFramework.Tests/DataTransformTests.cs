/*
 * Checks that the eSync transform strategies may rewrite the rows a sync selected, and that the
 * rows keep their change states. A DataTable is given one modified, one deleted and one added row,
 * then two strategies run over it through the handler. The first throws and the second prefixes
 * titles with the table name. The test then checks the new values, the unchanged row states and a
 * strategy-error status in the profile's request state.
 */
using System;
using System.Data;
using System.IO;
using Jallavik.Cms.CoreService;
using Jallavik.Cms.Extensibility;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;
using Xunit;

namespace Jallavik.DbSync.Framework.Tests
{
    /// <summary>The eSync data transform strategies change the rows a sync selected before they are sent.</summary>
    public class DataTransformTests
    {
        /// <summary>
        /// Throws for every row, so that the handler has to record the error and still go on to the
        /// next strategy.
        /// </summary>
        private class FailingStrategy : ESyncDataTransformStrategy
        {
            public override void OnAfterDataRowSelected(DataRow disconnectedRow, SyncDataTransformContext context)
            {
                throw new InvalidOperationException("strategy failed");
            }
        }

        /// <summary>
        /// Rewrites the title using the row's table name, e.g. "updated" in table "content" becomes
        /// "[content] updated".
        /// </summary>
        private class TitleStrategy : ESyncDataTransformStrategy
        {
            public override void OnAfterDataRowSelected(DataRow disconnectedRow, SyncDataTransformContext context)
            {
                disconnectedRow["title"] = "[" + context.RowContext.TableName + "] " + disconnectedRow["title"];
            }
        }

        [Fact]
        public void StrategyChangesAreWrittenBackKeepingEachRowsState()
        {
            // A unique folder under the temp path, so runs do not share a site path; it is removed
            // at the end of the test.
            BasicSyncProfile profile = new BasicSyncProfile { SitePath = Path.Combine(Path.GetTempPath(), "p033-" + Guid.NewGuid().ToString("N")), SyncID = "transform" };
            // Sets up the profile's request state, which the strategy error is later looked for
            // in.
            profile.InitializeRequestState();
            DataSyncRequest request = new DataSyncRequest { SyncProfile = profile };
            DBSyncProcessor processor = new DBSyncProcessor(new DataSyncManager());
            processor.SetLocalDatabaseInstanceForUnitTest(new LocalDatabase(request));

            DataTable table = new DataTable("content");
            table.Columns.Add("id", typeof(int));
            table.Columns.Add("title", typeof(string));
            table.Rows.Add(1, "original");
            table.Rows.Add(2, "deleted");
            // Makes both rows Unchanged, so the edits after it leave row 0 Modified, row 1 Deleted
            // and the new row 3 Added.
            table.AcceptChanges();
            table.Rows[0]["title"] = "updated";
            table.Rows[1].Delete();
            table.Rows.Add(3, "inserted");
            DataSet changes = new DataSet();
            changes.Tables.Add(table);

            // A failing strategy is recorded, and the next one still runs.
            ESyncDataTransformStrategyHandler.AddStrategyForUnitTest(new FailingStrategy());
            ESyncDataTransformStrategyHandler.AddStrategyForUnitTest(new TitleStrategy());
            ESyncDataTransformStrategyHandler.TestExecuteDataTransformStrategies(changes, processor);

            Assert.Equal("[content] updated", table.Rows[0]["title"]);
            Assert.Equal(DataRowState.Modified, table.Rows[0].RowState);
            Assert.Equal(DataRowState.Deleted, table.Rows[1].RowState);
            // A deleted row only has its Original version to read; it still holds "deleted", so
            // the strategy did not change it.
            Assert.Equal("deleted", table.Rows[1]["title", DataRowVersion.Original]);
            Assert.Equal("[content] inserted", table.Rows[2]["title"]);
            Assert.Equal(DataRowState.Added, table.Rows[2].RowState);
            Assert.Contains(profile.RequestState.StatusInfo, s => s.StatusCode == SyncStatusCode.StrategyProcessingError.ToString());
            Directory.Delete(profile.SitePath, true);
        }
    }
}
