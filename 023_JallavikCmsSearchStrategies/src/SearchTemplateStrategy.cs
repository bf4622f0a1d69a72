using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Search;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Summary description for SearchTemplateStrategy.
    /// </summary>
    public class SearchTemplateStrategy : TemplateStrategy
    {

        private ICrawler Crawler { get; set; }

        public SearchTemplateStrategy()
        {
            this.Crawler = ObjectFactory.GetCrawler();
        }

        #region OnAfterAddTemplate(TemplateData templateData, CmsEventArgs eventArgs)
        /// <summary>
        /// Called after a new template has been added
        /// </summary>
        /// <param name="templateData">The new template</param>
        public override void OnAfterAddTemplate(TemplateData templateData, CmsEventArgs eventArgs)
        {
            // The whole template is passed on; what gets indexed is up to the crawler.
            this.Crawler.AddTemplate(templateData);
        }
        #endregion

        #region OnAfterUpdateTemplate(TemplateData templateData, CmsEventArgs eventArgs)
        /// <summary>
        /// Called after a template has been updated
        /// </summary>
        /// <param name="templateData">The template being updated</param>
        public override void OnAfterUpdateTemplate(TemplateData templateData, CmsEventArgs eventArgs)
        {
            // Updates are forwarded unchanged, so the index entry matches the saved template.
            this.Crawler.UpdateTemplate(templateData);
        }
        #endregion

        #region OnAfterDeleteTemplate(long id, CmsEventArgs eventArgs)
        /// <summary>
        /// Called after a template has been deleted
        /// </summary>
        /// <param name="id">The ID of the template that has been deleted</param>
        public override void OnAfterDeleteTemplate(long id, CmsEventArgs eventArgs)
        {
            // Runs after the delete, so only the id is left to find the template's index entry.
            this.Crawler.DeleteTemplate(id);
        }
        #endregion
    }

}
