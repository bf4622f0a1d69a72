namespace Jallavik.Cms.CampaignManagement
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.CampaignManagement;
    using Jallavik.Cms.Framework.Localization.CloneRules;
    using Jallavik.Cms.Framework.Organization;

    using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

    /// <summary>
    /// The campaign data.
    /// </summary>
    [Serializable]
    public partial class CampaignData : Content, ILocalizationObject
    {
        /// <summary>
        /// Gets or sets the internal container data.
        /// </summary>
        protected ContentData InternalContainerData { get; set; }

        /// <summary>
        /// Gets or sets the content blocks.
        /// </summary>
        public List<LinkedContentData> ContentBlocks
        {
            // Returns the stored list as is; it is not created here and may be null until it is
            // set.
            get
            {
                return this.contentBlocks;
            }
            set
            {
                this.contentBlocks = value;
            }
        }

        /// <summary>
        /// Gets or sets the social channels.
        /// </summary>
        public List<SocialChannelData> SocialChannels
        {
            get
            {
                return this.socialChannels;
            }
            set
            {
                this.socialChannels = value;
            }
        }

        /// <summary>
        /// Gets or sets the landing pages.
        /// </summary>
        public List<LandingPageData> LandingPages
        {
            get
            {
                return this.landingPages;
            }
            set
            {
                this.landingPages = value;
            }
        }

        /// <summary>
        /// Gets or sets the calls to action.
        /// </summary>
        public List<CallToActionData> CallsToAction
        {
            get
            {
                return this.callsToAction;
            }
            set
            {
                this.callsToAction = value;
            }
        }

        /// <summary>
        /// Gets or sets the products.
        /// </summary>
        public List<CampaignProductData> Products
        {
            get
            {
                return this.products;
            }
            set
            {
                this.products = value;
            }
        }

        /// <summary>
        /// Gets or sets the additional properties.
        /// </summary>
        public List<CampaignAdditionalPropertyData> AdditionalProperties
        {
            get
            {
                return this.additionalProperties;
            }
            set
            {
                this.additionalProperties = value;
            }
        }

        /// <summary>
        /// Gets or sets the inheritance type.
        /// </summary>
        public Folder.InheritsType InheritType { get; set; }

        /// <summary>
        /// Gets or sets the inheritance record.
        /// </summary>
        public long InheritsFrom { get; set; }

        /// <summary>
        /// Gets or sets the start date of the campaign.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public new virtual DateTime StartDate { get; set; }

        /// <summary>
        /// Gets or sets the end date of the campaign.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public new virtual DateTime EndDate { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether it is dirty.
        /// </summary>
        public bool IsDirty
        {
            // Set and read independently of HasChanged; neither property updates the other.
            get
            {
                return this.isDirty;
            }

            set
            {
                this.isDirty = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether it has changed.
        /// </summary>
        public bool HasChanged
        {
            get
            {
                return this.hasChanged;
            }

            set
            {
                this.hasChanged = value;
            }
        }
    }

    /// <summary>
    /// The campaign landing page data class.
    /// </summary>
    public partial class CampaignLandingPageData
    {
        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual long Id { get; set; }

        /// <summary>
        /// Gets or sets the campaign id.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual long CampaignId { get; set; }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual string Title { get; set; }

        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual string Path { get; set; }
    }

    /// <summary>
    /// The campaign product data class.
    /// </summary>
    public partial class CampaignProductData
    {
        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual long Id { get; set; }

        /// <summary>
        /// Gets or sets the campaign id.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual long CampaignId { get; set; }

        /// <summary>
        /// Gets or sets the sku.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual string SKU { get; set; }

        /// <summary>
        /// Gets or sets the product name.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual string ProductName { get; set; }

        /// <summary>
        /// Gets or sets the taxonomy.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual string Taxonomy { get; set; }

        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual string Path { get; set; }
    }

    /// <summary>
    /// The campaign additional property data class.
    /// </summary>
    public partial class CampaignAdditionalPropertyData
    {
        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual long Id { get; set; }

        /// <summary>
        /// Gets or sets the campaign id.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual long CampaignId { get; set; }

        /// <summary>
        /// Gets or sets the key.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual string Key { get; set; }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public virtual string Value { get; set; }
    }
}
