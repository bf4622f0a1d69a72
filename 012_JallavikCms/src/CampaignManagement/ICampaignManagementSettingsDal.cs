namespace Jallavik.Cms.CampaignManagement
{
    #region Using Directives


    using Jallavik.Cms.Common;
    using Jallavik.Cms.BusinessObjects.Content;


    #endregion

    /// <summary>
    /// Defines a set methods for accessing Jallavik Collection API methods.
    /// </summary>
    public partial interface ICampaignManagementSettingsDal { }
}
