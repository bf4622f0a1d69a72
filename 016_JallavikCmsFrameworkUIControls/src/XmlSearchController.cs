using Jallavik.Cms.Search;

namespace Jallavik.Cms.Framework.UI.Controls
{
    /// <summary>
    /// Controller for Smart Form field search.
    /// </summary>
    public class XmlSearchController : SearchController
    {
        #region Variables

        /// <summary>
        /// ViewState key for the XML search model.
        /// </summary>
        protected const string ModelCacheKey = "XmlSearchModel";
        
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the XmlSearchController class.
        /// </summary>
        public XmlSearchController()
            : base()
        {
            
        }

        /// <summary>
        /// Initializes a new instance of the XmlSearchController class.
        /// </summary>
        /// <param name="controller">Search controller.</param>
        public XmlSearchController(ISearchController controller)
        {
            // Supplied inner controller used in place of the default.
            this.controller = controller;
        }
        #endregion
    }
}
