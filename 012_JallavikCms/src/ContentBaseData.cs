namespace Jallavik.Cms
{
    using System;

    using Jallavik.Cms.Common;

    using Microsoft.Practices.EnterpriseLibrary.Validation;

    /// <summary>
    /// Represents the base data for content.
    /// </summary>
    [Serializable]
    public class ContentBaseData : CmsLocalizedData<ContentBaseData>
    {
        #region Members

        /// <summary>
        /// Because the class is Serializable, these private fields are what gets serialized, so
        /// renaming or removing one changes what earlier serialized instances can be read into.
        /// </summary>
        private long m_intId;

        /// <summary>
        /// The string fields start empty rather than null, but their setters store null if given
        /// it.
        /// </summary>
        private string m_strTitle = string.Empty;

        private string m_image = string.Empty;

        private string m_imageThumbnail = string.Empty;

        private string m_strHtml = string.Empty;

        private string m_strTeaser = string.Empty;

        private string m_quicklink = string.Empty;

        private int m_intLanguageId;

        private int m_intType;

        private bool m_bPrivate;

        private EkEnumeration.CMSContentSubtype m_subType;

        /// <summary>
        /// Starts as a new instance so AssetData is not null by default. The setter does not
        /// prevent null being assigned later.
        /// </summary>
        private AssetData m_AssetData = new AssetData();

        #endregion

        #region Accessors

        /// <summary>
        /// Gets or sets the Id for the language of this content.
        /// </summary>
        /// <value>The ID for the language.</value>
        public int LanguageId
        {
            get
            {
                return this.m_intLanguageId;
            }

            set
            {
                this.m_intLanguageId = value;
            }
        }

        /// <summary>
        /// Gets or sets this content's title.
        /// </summary>
        /// <value>The title.</value>
        public string Title
        {
            get
            {
                return this.m_strTitle;
            }

            set
            {
                this.m_strTitle = value;
                // Titles longer than 200 characters are cut to their first 200, so a 250-character
                // title is stored as characters 0 to 199. A null or empty value skips the length
                // check and is stored as given, so Title can return null even though it starts
                // empty.
                if (!string.IsNullOrEmpty(this.m_strTitle) && this.m_strTitle.Length > 200)
                {
                    this.m_strTitle = this.m_strTitle.Substring(0, 200);
                }
            }
        }

        /// <summary>
        /// Gets or sets this content's teaser.
        /// </summary>
        /// <value>The teaser.</value>
        public string Teaser
        {
            get
            {
                return this.m_strTeaser;
            }

            set
            {
                this.m_strTeaser = value;
            }
        }

        /// <summary>
        /// Gets or sets this content's HTML.
        /// </summary>
        /// <value>The HTML.</value>
        public string Html
        {
            get
            {
                return this.m_strHtml;
            }

            set
            {
                this.m_strHtml = value;
            }
        }

        /// <summary>
        /// When content_subtype=2 on content table then this resource contains pointer to url.
        /// </summary>
        /// <value>The quicklink.</value>
        public string Quicklink
        {
            get
            {
                return this.m_quicklink;
            }

            set
            {
                this.m_quicklink = value;
            }
        }

        /// <summary>
        /// Gets or sets the content's image.
        /// </summary>
        /// <value>The image.</value>
        public string Image
        {
            get
            {
                return this.m_image;
            }

            set
            {
                this.m_image = value;
            }
        }

        /// <summary>
        /// Gets or sets the thumbnail for this content.
        /// </summary>
        /// <value>The image thumbnail.</value>
        [Obsolete("This property was deprecated in 8.5.")]
        public string ImageThumbnail
        {
            get
            {
                return this.m_imageThumbnail;
            }

            set
            {
                this.m_imageThumbnail = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this content item is private.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is private; otherwise, <c>false</c>.
        /// </value>
        public bool IsPrivate
        {
            get
            {
                return this.m_bPrivate;
            }

            set
            {
                this.m_bPrivate = value;
            }
        }

        /// <summary>
        /// Gets or sets the content type.
        /// </summary>
        /// <value>The type.</value>
        public int Type
        {
            get
            {
                return this.m_intType;
            }

            set
            {
                // The stored value is the result of MakeNonArchiveAssetContentType, not the raw
                // input, so reading Type back may not return the number that was assigned.
                this.m_intType = EkConstants.MakeNonArchiveAssetContentType(value);
            }
        }

        /// <summary>
        /// Gets or sets the content subtype.
        /// </summary>
        /// <value>The sub type.</value>
        public EkEnumeration.CMSContentSubtype SubType
        {
            get
            {
                return this.m_subType;
            }

            set
            {
                this.m_subType = value;
            }
        }

        /// <summary>
        /// Gets or sets the external type id.
        /// </summary>
        public long ExternalTypeId { get; set; }

        /// <summary>
        /// Gets or sets the asset data.
        /// </summary>
        /// <value>The asset data.</value>
        public AssetData AssetData
        {
            get
            {
                return this.m_AssetData;
            }

            set
            {
                this.m_AssetData = value;
            }
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Validates the content data.
        /// </summary>
        /// <returns>Returns validation result.</returns>
        public override ValidationResults Validate()
        {
            ValidationResults retValue = new ValidationResults();
            // Only the title is checked. A null or empty title adds a single error, and an empty
            // result collection means the data passed validation.
            if (string.IsNullOrEmpty(this.Title))
            {
                retValue.AddResult(new ValidationResult(this.GetMessage("js: alert title required"), this, null, null, null));
            }

            return retValue;
        }
        #endregion

    }
}
