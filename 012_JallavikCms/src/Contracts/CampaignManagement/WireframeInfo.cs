namespace Jallavik.Cms.Contracts.CampaignManagement
{
    using System;

    /// <summary>
    /// Wireframe information of the widget
    /// </summary>
    [Serializable]
    public class WireframeInfo
    {
        /// <summary>
        /// Wireframe template path
        /// </summary>
        public String TemplatePath;
       
        /// <summary>
        /// Wireframe configuration string
        /// </summary>
        public String Description;
    }
}
