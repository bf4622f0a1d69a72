/*
 * Holds the display data for one recommended catalog entry: on top of the group item base it adds
 * a recommendation type, entry type, language, text and image fields, pricing and a media gallery.
 * Text fields start empty, and pricing and media start as new empty objects, so a default instance
 * returns no null from them. Only the Media setter ignores null; every other setter stores
 * whatever it is given, null included.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    [Serializable]
    public class RecommendationItemData : EntryGroupItemData
    {
        private EkEnumeration.CatalogEntryType _entryType;
        private EkEnumeration.RecommendationType _type = EkEnumeration.RecommendationType.Default;
        private long _entryLanguage = 1033;
        private string _title = "";
        private string _image = "";
        private string _imageThumbnail = "";
        private string _html = "";
        private string _summary = "";
        private string _quicklink = string.Empty;
        /// <summary>
        /// Starts as an empty PricingData with no currencies, so any price lookup on it finds no
        /// match and gets a new default CurrencyPricingData instead.
        /// </summary>
        private PricingData _pricing = new PricingData();
        private MediaGalleryData _mediaData = new MediaGalleryData();

        public RecommendationItemData() { }

        /// <summary>
        /// Private, so only this class can build an item from id, group id and entry id through the
        /// base constructor.
        /// </summary>
        private RecommendationItemData(long id, long groupId, long entryId)
            : base(id, groupId, entryId) { }

        /// <summary>
        /// Writes the inherited _id and _entryId fields directly and does not set a group id; the
        /// language passed in replaces the 1033 default.
        /// </summary>
        public RecommendationItemData(long id, long entryId, long entryLanguage, EkEnumeration.RecommendationType recommendationType)
        {
            this._id = id;
            this._entryId = entryId;
            this._entryLanguage = entryLanguage;
            this._type = recommendationType;
        }

        public MediaGalleryData Media
        {
            get { return this._mediaData; }
            // A null assignment is ignored, so Media keeps its previous gallery rather than
            // becoming null.
            set { if (value != null) { this._mediaData = value; } }
        }

        public EkEnumeration.RecommendationType Type { get { return this._type; } set { this._type = value; } }

        public EkEnumeration.CatalogEntryType EntryType { get { return this._entryType; } set { this._entryType = value; } }

        public long EntryLanguage { get { return this._entryLanguage; } set { this._entryLanguage = value; } }

        public string Title { get { return this._title; } set { this._title = value; } }

        public string Image { get { return this._image; } set { this._image = value; } }

        public string ImageThumbnail { get { return this._imageThumbnail; } set { this._imageThumbnail = value; } }

        public string Html { get { return this._html; } set { this._html = value; } }

        public string Summary { get { return this._summary; } set { this._summary = value; } }

        public PricingData Pricing { get { return this._pricing; } set { this._pricing = value; } }

        /// <summary>
        /// An HREF link to the CMS URL of the catalog item
        /// </summary>
        public string Quicklink { get { return this._quicklink; } set { this._quicklink = value; } }
    }
}
