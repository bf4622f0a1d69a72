namespace Jallavik.Cms.Contracts.CampaignManagement
{
    using System;
    
    /// <summary>
    /// Widget Dependency type information
    /// </summary>
    [Serializable]
    public class WidgetDependency
    {
        /// <summary>
        /// ID for the widget dependency type.
        /// </summary>
        public Guid DependencyId;
        
        /// <summary>
        /// Dependency type of the widget
        /// </summary>
        public String DependencyType;
        
        /// <summary>
        /// Additional information about the widget dependency.
        /// </summary>
        public String DependencyData;
        
        /// <summary>
        /// LocalID will hold automacatically generated Id as page refreshes.This will 
        /// be a transient value. This is needed to identify widget dependency
        /// in case of multiple widgets being added to the page. 
        /// </summary>
        [NonSerialized]
        public String LocalId;
    }
}
