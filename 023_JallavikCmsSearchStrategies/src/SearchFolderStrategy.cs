using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Summary description for SearchFolderStrategy.
    /// </summary>
    internal class SearchFolderStrategy : FolderStrategy
    {
        private ICrawler Crawler { get; set; }

        public SearchFolderStrategy()
        {
            this.Crawler = ObjectFactory.GetCrawler();
        }

        #region OnAfterAddFolder(FolderData folderData, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_folderadd event.
        /// This event listener will add folder items to the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterAddFolder(FolderData folderData, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.AddFolder(folderData);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterUpdateFolder(FolderData folderData, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_folderupdate event.
        /// This event listener will update folder items to the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterUpdateFolder(FolderData folderData, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.UpdateFolder(folderData);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnBeforeDeleteFolder(long Id, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_folderdelete event.
        /// This event listener will delete folder items to the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnBeforeDeleteFolder(long Id, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.DeleteFolder(Id);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterCopy(long oldFolderID, long newFolderID, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_foldercopy event.
        /// This event listener will copy folder items to the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterCopy(long oldFolderID, long newFolderID, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.CopyFolder(oldFolderID, newFolderID);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterMove(long folderID, CmsEventArgs eventArgs)
        /// <summary>
        /// Corresponds to the cms_after_foldermove event.
        /// This event listener will update folder items to the database, 
        /// so no further processing of the database is required
        /// </summary>
        public override void OnAfterMove(long folderID, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.MoveFolder(folderID);
            Log.WriteEndMethod();
        }
        #endregion
    }
}
