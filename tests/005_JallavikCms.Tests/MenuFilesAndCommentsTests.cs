/*
 * Four independent facts cover where a menu item lands among its siblings, how the localization
 * file helpers fail on a missing source, and how adding a task comment fails. The ordinal fact
 * builds dynamic siblings and compares the helper's comma-joined order of ids. The file facts each
 * work in their own temporary folder and delete it in a finally block. The comment fact needs only
 * a request whose caller and user ids match the comment's user.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.IO;
using System.Threading.Tasks;
using Jallavik.Cms.BusinessObjects.Localization;
using Jallavik.Cms.BusinessObjects.Organization;
using Jallavik.Cms.BusinessObjects.Settings;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Settings;
using Xunit;
using MenuItemData = Jallavik.Cms.Organization.MenuItemData;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    public class MenuFilesAndCommentsTests
    {
        [Fact]
        public void AMenuItemMovedIntoAGapBetweenOrdinalsKeepsItsPlace()
        {
            // Each sibling is an ExpandoObject filled through its dictionary interface, so at run
            // time the dynamic list exposes Id and Ordinal as ordinary members.
            Func<long, int, object> sibling = (id, ordinal) =>
            {
                IDictionary<string, object> item = new ExpandoObject();
                item["Id"] = id;
                item["Ordinal"] = ordinal;
                return item;
            };
            // Wraps the item being moved, with its new ordinal, and returns the helper's
            // comma-separated ids in the resulting order.
            Func<List<dynamic>, long, int, string> move = (siblings, id, ordinal) =>
                new OrdinalHelper().GetOrderedListOfIds(new MenuItemData { Id = id, Ordinal = ordinal }, siblings);

            // Item 30 moves from ordinal 9 to 5, which still sorts after 20 at ordinal 2, so the
            // order stays 10,20,30.
            Assert.Equal("10,20,30", move(new List<dynamic> { sibling(10, 1), sibling(20, 2), sibling(30, 9) }, 30, 5));
            // Item 10 moves from ordinal 2 to 3, which is still below 20 at ordinal 5, so again
            // nothing reorders.
            Assert.Equal("10,20,30", move(new List<dynamic> { sibling(10, 2), sibling(20, 5), sibling(30, 6) }, 10, 3));
        }

        [Fact]
        public void MovingAFileThatIsMissingLeavesTheFileAtTheDestination()
        {
            // The "N" GUID format gives each run a folder name of its own, so runs never share
            // files.
            string folder = Path.Combine(Path.GetTempPath(), "MenuFilesAndCommentsTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                string destination = Path.Combine(folder, "job.xlf");
                // The destination already holds content, so the test can show that a failed move
                // neither deletes nor overwrites it.
                File.WriteAllText(destination, "translated");

                // The source does not exist, and ThrowsAny also accepts subclasses of IOException
                // such as FileNotFoundException.
                Assert.ThrowsAny<IOException>(() => LocalizationCommon.MoveFile(Path.Combine(folder, "gone.xlf"), folder, "job.xlf"));
                Assert.Equal("translated", File.ReadAllText(destination));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void CopyingAFileThatIsMissingIsAnError()
        {
            // The folder is not created here, so the first copy targets a tree that does not
            // exist.
            string folder = Path.Combine(Path.GetTempPath(), "MenuFilesAndCommentsTests-" + Guid.NewGuid().ToString("N"));
            try
            {
                // The copy runs on a pool task so that a call which never returns cannot hang the
                // test; the wait below bounds it.
                Task<string> copy = Task.Run(() => LocalizationCommon.CopyFile(Path.Combine(folder, "missing", "a.pdf"), folder, "a.pdf", LocalizationCommon.CopyExistingFileBehavior.Overwrite));
                // WaitOne returns false if the task is still running after 20 seconds, and the
                // assertion then fails with this message.
                Assert.True(((IAsyncResult)copy).AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(20)), "the copy did not end");
                // A faulted task wraps its error in an AggregateException, and this must be
                // exactly DirectoryNotFoundException, not a subclass.
                Assert.IsType<DirectoryNotFoundException>(copy.Exception.InnerException);

                // The test itself never creates the folder, so this write succeeds only if the
                // failed copy above created the destination folder.
                File.WriteAllText(Path.Combine(folder, "b.pdf"), "old");
                // Even with an existing destination and Overwrite, a missing source must still
                // throw.
                Assert.ThrowsAny<IOException>(() => LocalizationCommon.CopyFile(Path.Combine(folder, "c.pdf"), folder, "b.pdf", LocalizationCommon.CopyExistingFileBehavior.Overwrite));
            }
            finally
            {
                // The folder exists only if CopyFile created it, so the delete is guarded.
                if (Directory.Exists(folder))
                {
                    Directory.Delete(folder, true);
                }
            }
        }

        [Fact]
        public void ACommentTheDatabaseDoesNotStoreIsAnError()
        {
            EkRequestInformation request = TestRequestInfo.Request();
            request.CallerId = 5;
            request.UserId = 5;
            request.IsMembershipUser = 1;

            // Any exception type satisfies ThrowsAny; the comment's UserId matches the request's
            // caller and user ids.
            Assert.ThrowsAny<Exception>(() => new TaskCommentManager(request).Add(new TaskCommentData { TaskId = 3, UserId = 5, TaskComment = "Looks good" }));
        }
    }
}
