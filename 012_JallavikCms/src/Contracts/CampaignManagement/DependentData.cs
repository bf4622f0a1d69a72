namespace Jallavik.Cms.Contracts.CampaignManagement
{
    using System;
    
    /// <summary>
    /// Dependency object shown in the place holder user interface
    /// </summary>
    [Serializable]
    public class DependentData
    {
        /// <summary>
        /// Name of the Dependency Object - This name will appear
        /// in the place holder user interface ( PB Result Page Grid)
        /// </summary>
        public String ObjectName { get; set; }

        /// <summary>
        /// Name of the Dependency Object Value - This value will appear
        /// in the place holder user interface ( PB Result Page Grid)
        /// </summary>
        public Object ObjectValue { get; set; }
    }
}
