using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Summary description for SearchLibraryStrategy.
    /// </summary>
    public class SearchLibraryStrategy : LibraryStrategy
    {
        /// <summary>
        /// Not read anywhere in this class.
        /// </summary>
        private const string QuickLinkItemType = "quicklinks";

        private ICrawler Crawler { get; set; }

        public SearchLibraryStrategy()
        {
            this.Crawler = ObjectFactory.GetCrawler();
        }

        #region OnAfterAdd(LibraryData lib, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_libraryadd event.
        /// This event listener will add Library items to the database,  
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterAdd(LibraryData libraryData, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // A null item is treated as a quicklink and is not indexed.
            if (libraryData != null) // NULL is assumed to be a quicklink
            {
                this.Crawler.AddLibraryItem(libraryData);
            }
            Log.WriteEndMethod();
        }
        #endregion

        #region OnBeforeDelete(long id, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_librarydelete event.
        /// This event listener will delete Library items in the database,  
        /// so no further processing of the database is required
        /// </summary>
        public override void OnBeforeDelete(long id, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.DeleteLibraryItem(id);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterUpdate(LibraryData lib, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_libraryupdate event.
        /// This event listener will updated library items to the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterUpdate(LibraryData libraryData, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // As with adds, a null item is treated as a quicklink and skipped.
            if (libraryData != null) // NULL is assumed to be a quicklink
            {
                this.Crawler.UpdateLibraryItem(libraryData);
            }
            Log.WriteEndMethod();
        }
        #endregion
    }
}
