/*
 * Supplies a fixed, in-memory set of dashboard query results so the dashboard can run without a
 * real search back end. GetQueryResults builds a new list of 13 QueryResult entries on every call
 * and stamps their date fields relative to the current UTC time. It fills list-valued fields
 * through two helpers: MakeList splits a delimited string into a list or yields null, and
 * MakeMenuData builds a fresh set of seven menu actions for each entry. MockQueryService counts
 * and pages the returned sequence, so the number and order of entries decide how many pages it
 * reports.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Jallavik.Cms.UX.Dashboard.Models;

namespace Jallavik.Cms.UX.Dashboard.Web.Mocks
{
    /// <summary>
    /// The class holds no fields and only produces sample data, so every call rebuilds that data
    /// from scratch; the attribute keeps the class out of code coverage results.
    /// </summary>
    [ExcludeFromCodeCoverageAttribute()]
    public static class MockQueryResults
    {
        /// <summary>
        /// Entries come back in insertion order: 101, 102, 103, then ten entries that all carry Id
        /// 104 with identical field values. With 13 entries and MockQueryService's default page
        /// size of 10, page 1 holds 101 through the seventh copy of 104, and page 2 holds the last
        /// three copies.
        /// </summary>
        public static IEnumerable<QueryResult> GetQueryResults()
        {
            // The four dates are captured once and shared by every entry, so all entries report
            // the same timestamps. DateTime.ToString() with no arguments formats with the current
            // culture, so the text of these fields depends on the server's culture settings, and
            // code that parses them back would need that same culture.
            var dateOneMonthPrior = System.DateTime.UtcNow.AddMonths(-1).ToString();
            var dateSixMonthsPrior = System.DateTime.UtcNow.AddMonths(-6).ToString();
            // Created is one year back and LastModified one month back, so each entry's
            // modification time falls after its creation time.
            var dateOneYearPrior = System.DateTime.UtcNow.AddYears(-1).ToString();
            // StartDate six months back and EndDate one year ahead give every entry a window that
            // contains the moment of the call, whenever the call happens.
            var dateOneYearAhead = System.DateTime.UtcNow.AddYears(1).ToString();

            // A List keeps entries in the order they are added, and paging in MockQueryService
            // depends on that order.
            var collection = new List<QueryResult>();
            // Entry 101 is the only one in the Root folder at path /1/, the only one with Status
            // "A", and the only one with an empty SmartFormType, and it has full map fields.
            // MakeList splits only on commas, so its Tags value becomes the one-element list ["New
            // Snazzy Awesome"], not three separate words.
            collection.Add(new QueryResult
            {
                Id = 101,
                Title = "some content item 101",
                Summary = "the summary of some content item 101",
                Status = "A",
                Template = "/Template.aspx",
                Link = "/Template.aspx?id=101",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "Application Adminstrator",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1024",
                HasImage = true,
                ImageSrc = "image101.jpg",
                ImageThumbSrc = "thumbImage101.jpg",
                IsPrivate = false,
                FolderId = "1",
                FolderName = "Root",
                FolderPath = "/1/",
                Taxonomy = MakeList("Main", ','),
                SmartFormType = "",
                Tags = MakeList("New Snazzy Awesome", ','),
                MapAddress = "100 Sample Road, Exampletown, ST, 00000",
                MapDate = dateOneMonthPrior,
                MapLatitude = "12.3456° N",
                MapLongitude = "65.4321° W",
                MenuItems = MakeMenuData()
            });
            // Entry 102 differs from 101 in Status "P", a larger Size string, folder 2 at /1/2/
            // and taxonomy "Main/Content". The slash is not a delimiter, so "Main/Content" stays a
            // single list element.
            collection.Add(new QueryResult
            {
                Id = 102,
                Title = "some content item 102",
                Summary = "the summary of some content item 102",
                Status = "P",
                Template = "/Template.aspx",
                Link = "/Template.aspx?id=102",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "Application Adminstrator",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "4096",
                HasImage = true,
                ImageSrc = "image102.jpg",
                ImageThumbSrc = "thumbImage102.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = MakeList("Informative Rightous", ','),
                MapAddress = "100 Sample Road, Exampletown, ST, 00000",
                MapDate = dateOneMonthPrior,
                MapLatitude = "12.3456° N",
                MapLongitude = "65.4321° W",
                MenuItems = MakeMenuData()
            });
            // Entry 103 covers the sparse case: Language 1034 instead of 1033, a template under
            // /Localized/, Tags set to null rather than an empty list, MapDate null and the other
            // map fields as empty strings. Any view that renders tags or map data must handle both
            // null and empty values here.
            collection.Add(new QueryResult
            {
                Id = 103,
                Title = "some Spanish content item 103",
                Summary = "the summary of some content item 103",
                Status = "I",
                Template = "/Localized/Template.aspx",
                Link = "/Localized/Template.aspx?id=103",
                Language = 1034,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "Application Adminstrator",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "4096",
                HasImage = true,
                ImageSrc = "image103.jpg",
                ImageThumbSrc = "thumbImage103.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            // This block and the nine after it are identical entries that share Id 104, Link and
            // image names. They are still separate objects, each with its own taxonomy and menu
            // lists, and they bring the count to 13. Any lookup by Id finds ten matches for 104.
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            // This copy is at index 5. With a page size of 5 it starts page 2, because Skip((2 -
            // 1) * 5) passes over indices 0 to 4.
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            // This copy is at index 9, the last entry on page 1 with a page size of 10. With a
            // page size of 5 it is the last entry on page 2 instead.
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            // This copy is at index 10, the first entry of page 2 at the default page size.
            // MockQueryService skips (2 - 1) * 10 = 10 entries to reach it.
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            // This is the last entry, at index 12. With a page size of 10, page 2 ends here after
            // three entries, and any page beyond 2 comes back empty.
            collection.Add(new QueryResult
            {
                Id = 104,
                Title = "Lorem ipsum dolor sit amet",
                Summary = "Lorem ipsum dolor sit amet, consectetur adipiscing elit. Vestibulum eget sollicitudin tellus. Fusce sit amet vehicula mi. In felis tellus, ullamcorper at consectetur ac, ullamcorper placerat magna.",
                Status = "I",
                Template = "/LoremTemplate.aspx",
                Link = "/LoremTemplate.aspx?id=104",
                Language = 1033,
                Type = "1",
                Subtype = "0",
                Created = dateOneYearPrior,
                LastModified = dateOneMonthPrior,
                LastEditor = "sit amet",
                StartDate = dateSixMonthsPrior,
                EndDate = dateOneYearAhead,
                Size = "1234",
                HasImage = true,
                ImageSrc = "image104.jpg",
                ImageThumbSrc = "thumbImage104.jpg",
                IsPrivate = false,
                FolderId = "2",
                FolderName = "Content",
                FolderPath = "/1/2/",
                Taxonomy = MakeList("Main/Content", ','),
                SmartFormType = "1",
                Tags = null,
                MapAddress = "",
                MapDate = null,
                MapLatitude = "",
                MapLongitude = "",
                MenuItems = MakeMenuData()
            });
            // The List is returned typed as IEnumerable. The consumer calls Count() and then
            // Skip/Take on it, and because the value is already a materialized list, enumerating
            // it twice does not rebuild the entries.
            return collection;
        }

        /// <summary>
        /// Returns null, not an empty list, when the input is null or empty, so fields filled by
        /// this method must be read with null meaning no values. Empty pieces are kept: "a,,b"
        /// gives ["a", "", "b"], and "a," gives ["a", ""]. Every call in this class passes ','
        /// explicitly, which matches the default.
        /// </summary>
        private static List<string> MakeList(string continuousInput, char delimiter = ',')
        {
            List<string> result = null;
            // The guard keeps a null input from reaching Split; calling an instance method on a
            // null string would throw NullReferenceException.
            if (!string.IsNullOrEmpty(continuousInput))
            {
                // ToList turns Split's array into the List<string> that is returned. Each call
                // builds a new list, so no two entries share a taxonomy or tag list.
                result = continuousInput.Split(delimiter).ToList();
            }
            return result;
        }

        /// <summary>
        /// Builds seven actions in display order: Edit, Preview, View Content Difference, View
        /// History, Add Task, Properties, Workarea. A new list is built on each call, so each
        /// result owns its own menu. The method takes no input, so every result's menu carries the
        /// same literal ids in its URLs, no matter which entry it belongs to.
        /// </summary>
        private static IEnumerable<MenuItem> MakeMenuData()
        {
            var answer = new List<MenuItem>();
            // Each OnClick value is JavaScript for a click handler. It calls
            // EkTbWebMenuPopUpWindow with a URL, a window name and four numbers, then returns
            // false, which in a browser cancels the element's default click action. Ampersands in
            // the query strings are written as &amp;, their HTML-encoded form, so the text can sit
            // inside an HTML attribute.
            answer.Add(new MenuItem
            {
                OnClick = "javascript:EkTbWebMenuPopUpWindow('/WorkArea/editarea.aspx?id=300&amp;folder_id=73&amp;type=update&amp;LangType=1033', 'Edit', 900,900, 1, 1);return false;",
                Title = "Edit"
            });
            // Preview is the only action whose URL is not a literal. It calls GetPreviewURL(), so
            // this item works only where the rendered page defines that script function.
            answer.Add(new MenuItem
            {
                OnClick = "javascript:EkTbWebMenuPopUpWindow(GetPreviewURL(), 'Preview', 900,580, 1, 1);return false;",
                Title = "Preview"
            });
            // Compare passes the numeric arguments 785 and 650 where most other actions pass 900
            // and 580, and Edit passes 900 and 900.
            answer.Add(new MenuItem
            {
                OnClick = "javascript:EkTbWebMenuPopUpWindow('/WorkArea/compare.aspx?id=300&amp;LangType=1033', 'Compare',  785, 650, 1, 1);return false;",
                Title = "View Content Difference"
            });
            answer.Add(new MenuItem
            {
                OnClick = "javascript:EkTbWebMenuPopUpWindow('/WorkArea/historyarea.aspx?action=report&amp;id=300&amp;showbackbutton=false&amp;LangType=1033', 'History', 900,580, 1, 1);return false;",
                Title = "View History"
            });
            // Add Task has the longest query string, including ContentNav, TreeVisible and
            // callbackpage parameters. Its percent-encoded characters are passed through exactly
            // as written.
            answer.Add(new MenuItem
            {
                OnClick = "javascript:EkTbWebMenuPopUpWindow('/WorkArea/tasks.aspx?action=AddTask&amp;cid=300&amp;LangType=1033&amp;folder_id=73&amp;ContentNav=%5c%5cMainSite%5c%5cContent%5c%5cHome&amp;TreeVisible=Content&amp;callbackpage=exit.htm', 'AddTask', 900,580, 1, 1);return false;",
                Title = "Add Task"
            });
            // Properties and Workarea both pass 'Admin400' as the window name. Each of the other
            // five actions uses its own distinct name.
            answer.Add(new MenuItem
            {
                OnClick = "javascript:EkTbWebMenuPopUpWindow('/WorkArea/workarea.aspx?tab=properties&amp;page=content.aspx&amp;folder_id=73&amp;ContentNav=%5c%5cMainSite%5c%5cContent%5c%5cHome&amp;TreeVisible=Content&amp;action=viewstaged&amp;id=300&amp;LangType=1033', 'Admin400', 900,580, 1, 1);return false;",
                Title = "Properties"
            });
            // Workarea is the only action whose URL carries no content or folder id, only
            // LangType.
            answer.Add(new MenuItem
            {
                OnClick = "javascript:EkTbWebMenuPopUpWindow('/WorkArea/workarea.aspx?LangType=1033', 'Admin400', 900,580, 1, 1);return false;",
                Title = "Workarea"
            });
            // The return type is IEnumerable<MenuItem>, but the object is a List, so each result's
            // MenuItems holds its own seven-item collection.
            return answer;
        }
    }
}
