using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Summary description for SearchMetaDataStrategy.
    /// </summary>
    public class SearchMetaDataStrategy : MetaDataStrategy
    {
        private ICrawler Crawler { get; set; }

        public SearchMetaDataStrategy()
        {
            this.Crawler = ObjectFactory.GetCrawler();
        }

        #region OnAfterMetaTypeAdded
        /// <summary>
        /// Able to handle new metadata types
        /// </summary>
        /// <param name="metaType">The new metadata type that has been added</param>
        public override void OnAfterMetaTypeAdded(MetaTypeBaseData metaType, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // Each new metadata type becomes a crawler property so values of that type can be
            // searched.
            this.Crawler.AddProperty(metaType);
            Log.WriteEndMethod();
        }
	    #endregion

        #region OnAfterMetaTypeEdited

        /// <summary>
        /// Able to handle metadata being edited
        /// </summary>
        /// <param name="metaType">The edited metadata type</param>
        public override void OnAfterMetaTypeEdited(MetaTypeBaseData metaType, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            this.Crawler.UpdateProperty(metaType);
            Log.WriteEndMethod();
        }
        #endregion

        #region OnAfterMetaTypeDeleted

        /// <summary>
        /// Able to handle metadata being deleted
        /// </summary>
        /// <param name="metaTypeId">The ID of the metadata type to delete</param>
        public override void OnAfterMetaTypeDeleted(long metaTypeId, CmsEventArgs eventArgs)
        {
            Log.WriteStartMethod();

            // Only the id is available, since the type has already been deleted.
            this.Crawler.DeleteProperty(metaTypeId);
            Log.WriteEndMethod();
        }
        #endregion
    }
}
