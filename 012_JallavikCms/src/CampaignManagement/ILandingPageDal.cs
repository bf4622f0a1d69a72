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
    public partial interface ILandingPageDal { 
        #region Seller
        /// <summary>
        /// Updates only the named fields of an existing landing page.
        /// </summary>
        void UpdateExistingDataValues(LandingPageData landingPageData, List<string> fieldNames);
        #endregion // seller
    }
}
