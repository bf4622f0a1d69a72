namespace Jallavik.Cms.CampaignManagement
{
    using Jallavik.Cms.Framework.Localization.CloneRules;
    using Jallavik.Cms.Contracts.CampaignManagement;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO.LBHelper;
    using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
    using Organization;

    public partial class LandingPageData: Content, ILocalizationObject
    {
        #region Seller

        /// <summary>
        /// Gets or sets the inheritance type
        /// </summary>
        public Folder.InheritsType InheritType { get; set; }

        /// <summary>
        /// Gets or sets the inheritance record
        /// </summary>
        public long InheritsFrom { get; set; }

        #endregion // seller
    }
}
