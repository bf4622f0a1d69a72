/*
 * Extends the call-to-action content type with folder inheritance, its CTAType and three lists of
 * button, image and text-link variants; the class attribute tags it with the CallToAction content
 * type number. The properties pass values to and from their backing fields without any checks.
 */
namespace Jallavik.Cms.CampaignManagement
{
    #region Using Directives

    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Api;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.Contracts.Content;
    using Jallavik.Cms.Framework.Localization.CloneRules;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.DataIO.LBHelper;

    using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;

    #endregion

    [Jallavik.Cms.DataIO.LBHelper.Update.JallavikCMSContentType((int)Jallavik.Cms.BusinessObjects.Content.eContentType.CallToAction)]
    public partial class CallToActionData : Content, ILocalizationObject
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

        public CTAType CTAType
        {
            get { return this.ctaType; }
            set { this.ctaType = value; }
        }

        /// <summary>
        /// The setter replaces the list reference itself, and the getter hands out the stored list,
        /// so changes made to that list go into this object.
        /// </summary>
        public List<ButtonCTAData> ButtonCtaList
        {
            get
            {
                return this.buttonCtaList;
            }

            set
            {
                this.buttonCtaList = value;
            }
        }

        public List<ImageCTAData> ImageCtaList
        {
            get
            {
                return this.imageCtaList;
            }

            set
            {
                this.imageCtaList = value;
            }
        }

        public List<TextLinkCTAData> TextLinkCtaList
        {
            get
            {
                return this.textLinkCtaList;
            }

            set
            {
                this.textLinkCtaList = value;
            }
        }

        /// <summary>
        /// Declared new, so this date hides the base member of the same name. Code that holds the
        /// object as Content reads and writes the base member, not this one; EndDate below behaves
        /// the same way.
        /// </summary>
        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public new virtual DateTime StartDate { get; set; }

        [Jallavik.Cms.DataIO.LBHelper.Update.AllowCloneBehavior(AllowCloneBehavior.AlwaysCopy)]
        public new virtual DateTime EndDate { get; set; }


        #endregion // seller
    }
}
