namespace Jallavik.Cms.CampaignManagement
{
    #region Using Directives

    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.CampaignManagement;

    #endregion

    /// <summary>
    /// Defines a set methods for accessing Jallavik Collection API methods.
    /// </summary>
    public partial interface ICampaignDal {
        #region Seller
        /// <summary>
        /// Updates only the named fields of an existing campaign.
        /// </summary>
        void UpdateExistingDataValues(CampaignData campaignData, List<string> fieldNames);
        #endregion // seller
    }
}
