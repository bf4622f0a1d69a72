namespace Jallavik.Cms.Contracts.CampaignManagement
{
    using System;
    using System.Collections.Generic;
    
    /// <summary>
    /// Manifest information of the widget
    /// </summary>
    [Serializable]
    public class ManifestData
    {
        /// <summary>
        /// User defined ID for the widget
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// User defined Name of the widget
        /// </summary>
        public String Name { get; set; }

        /// <summary>
        /// User defined thumbnail image path of the widget
        /// </summary>
        public String Thumbnail { get; set; }
        
        /// <summary>
        /// List of widget information
        /// </summary>
        public List<WidgetDependency> DependencyList;

        /// <summary>
        /// string type of pagebuilder xml input
        /// </summary>
        public String PageBuilderXml;

        /// <summary>
        /// Wireframe representation for the page builder
        /// </summary>
        public WireframeInfo LayoutWireframe;

        /// <summary>
        /// Identifies whether the widget is a result page
        /// </summary>
        public bool IsResultPage { get; set; }
    }
}
