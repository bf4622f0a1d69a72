#region Using Directives

using Jallavik.Cms.Framework.CustomFields;

#endregion

namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// Everything from small menus, to feature options and more.
    /// </summary>
    public partial class CampaignManagementSettingsData
    {
        /// <summary>
        /// Creates settings with no values set.
        /// </summary>
        public CampaignManagementSettingsData()
        { }
    }
}
