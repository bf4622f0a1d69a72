namespace Jallavik.Cms.CampaignManagement
{
    #region Using Directives


    using Jallavik.Cms.Common;


    #endregion

    /// <summary>
    /// Defines a set methods for accessing Jallavik Collection API methods.
    /// </summary>
    public partial interface ICampaignManagementSettingsDal { }
}
