/*
 * Holds one item attached to a taxonomy node, as plain fields with no logic: title, teaser, links,
 * images, editor names, dates, folder, status, asset and analytics data. Most fields can be
 * reached through a current property and through a hidden obsolete alias that shares the field, so
 * a write through either name is seen through both. Most current properties serialize under
 * element names with the TaxonomyItem prefix, and Id is overridden to read the item's own id
 * field. Some pairs that look alike keep separate storage, such as the DateTime DateModified and
 * the string TaxonomyItemDateModified.
 */
using Jallavik.Cms.Common;
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
    [Serializable]
    public class TaxonomyItemData : CmsData<TaxonomyItemData>
    {
        #region Properties

        /// <summary>
        /// Id of the taxonomy node the item belongs to, kept apart from the item's own id in
        /// m_intTaxonomyItemId.
        /// </summary>
        private long m_intTaxonomyId;
        private long m_intTaxonomyItemId;
        /// <summary>
        /// The two language fields start differently: the taxonomy language at -1 and the item
        /// language at 1033, so an item built without setting either reports those values.
        /// </summary>
        private int m_intTaxonomyLanguage = -1;
        private int m_intTaxonomyItemLanguage = 1033;
        private Jallavik.Cms.Common.EkEnumeration.TaxonomyItemType m_intTaxonomyItemType;
        private long m_intTaxonomyItemAddedUser;
        private string m_strTaxonomyItemTitle = "";
        private string m_strTaxonomyItemTeaser = "";
        private string m_strTaxonomyItemQuickLink = "";
        /// <summary>
        /// One AssetData object is shared by AssetData, AssetInfo and TaxonomyItemAssetInfo;
        /// assigning through any of them replaces it for all three. It is null until set.
        /// </summary>
        private Jallavik.Cms.Common.AssetData m_AssetData;
        private string m_strTaxonomyItemEditorLastName = "";
        private string m_strTaxonomyItemEditorFirstName = "";
        /// <summary>
        /// Only the obsolete string TaxonomyItemDateModified uses this field; DateModified is a
        /// separate auto-property.
        /// </summary>
        private string m_strTaxonomyItemDateModified = "";
        /// <summary>
        /// The display-date strings start empty, and this class never fills them from DateCreated
        /// or DateModified.
        /// </summary>
        private string m_strTaxonomyItemDisplayDateCreated = string.Empty;
        private string m_strTaxonomyItemDisplayDateModified = "";
        private string m_strTaxonomyItemHtml = "";
        private string m_strTaxonomyItemThumbnail = "";
        private string m_strTaxonomyItemImage = "";
        private int m_intTaxonomyObjectType;
        private string m_strTaxonomyItemFilePath = "";
        /// <summary>
        /// FolderId starts at -1, not 0.
        /// </summary>
        private long m_intTaxonomyItemFolderId = -1;
        private string m_contentType = "";
        /// <summary>
        /// Status starts explicitly at ItemStatus.None.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.ItemStatus m_contentStatus = Jallavik.Cms.Common.EkEnumeration.ItemStatus.None;
        /// <summary>
        /// GoLiveDate and EndDate read as DateTime.MinValue until set.
        /// </summary>
        private DateTime m_dtTaxonomyItemGoLiveDate;
        private DateTime m_dtTaxonomyItemEndDate;
        private Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype m_TaxonomyItemSubType;
        /// <summary>
        /// Null until set; AnalyticsInfo and TaxonomyItemAnalyticsInfo both read and write it.
        /// </summary>
        private Jallavik.Cms.Common.AnalyticsData m_analyticsInfo;

        /// <summary>
        /// Reads and writes m_intTaxonomyItemId rather than base.Id, so Id, ItemId and the obsolete
        /// TaxonomyItemId are one value; setting ItemId to 42 makes Id return 42.
        /// </summary>
        public override long Id
        {
            get
            {
                return m_intTaxonomyItemId;
            }
            set
            {
                m_intTaxonomyItemId = value;
            }
        }

        public long TaxonomyId
        {
            get
            {
                return m_intTaxonomyId;
            }
            set
            {
                m_intTaxonomyId = value;
            }
        }
        /// <summary>
        /// An auto-property with its own storage and no link to any name field on the taxonomy
        /// node; it is null until set.
        /// </summary>
        public string TaxonomyTitle { get; set; }

        /// <summary>
        /// Uses the same field as AssetInfo but has no XmlElement name, so it serializes as
        /// AssetData, while AssetInfo serializes as TaxonomyItemAssetInfo.
        /// </summary>
        public AssetData AssetData
        {
            get
            {
                return m_AssetData;
            }
            set
            {
                m_AssetData = value;
            }
        }

        /// <summary>
        /// ContentType is a free string that starts as ""; it is kept apart from ContentSubType and
        /// ObjectType.
        /// </summary>
        public string ContentType
        {
            get
            {
                return m_contentType;
            }
            set
            {
                m_contentType = value;
            }
        }

        #region Implementations

        /// <summary>
        /// The element name TaxonomyItemStatus is also the name of the obsolete alias that shares
        /// this field.
        /// </summary>
        [System.Xml.Serialization.XmlElement("TaxonomyItemStatus")]
        public Jallavik.Cms.Common.EkEnumeration.ItemStatus Status
        {
            get
            {
                return m_contentStatus;
            }
            set
            {
                m_contentStatus = value;
            }
        }

        public Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype ContentSubType
        {
            get
            {
                return m_TaxonomyItemSubType;
            }
            set
            {
                m_TaxonomyItemSubType = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemAnalyticsInfo")]
        public Jallavik.Cms.Common.AnalyticsData AnalyticsInfo
        {
            get
            {
                return m_analyticsInfo;
            }
            set
            {
                m_analyticsInfo = value;
            }
        }

        /// <summary>
        /// TaxonomyLanguageId and the obsolete TaxonomyLanguage share the field that starts at -1;
        /// ItemLanguageId is the other language field and starts at 1033.
        /// </summary>
        public int TaxonomyLanguageId
        {
            get
            {
                return m_intTaxonomyLanguage;
            }
            set
            {
                m_intTaxonomyLanguage = value;
            }
        }

        /// <summary>
        /// Shares m_intTaxonomyItemId with the Id override, so the TaxonomyItemId element written
        /// here carries the same number as Id.
        /// </summary>
        [System.Xml.Serialization.XmlElement("TaxonomyItemId")]
        public long ItemId
        {
            get
            {
                return m_intTaxonomyItemId;
            }
            set
            {
                m_intTaxonomyItemId = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemLanguage")]
        public int ItemLanguageId
        {
            get
            {
                return m_intTaxonomyItemLanguage;
            }
            set
            {
                m_intTaxonomyItemLanguage = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemType")]
        public Jallavik.Cms.Common.EkEnumeration.TaxonomyItemType ItemType
        {
            get
            {
                return m_intTaxonomyItemType;
            }
            set
            {
                m_intTaxonomyItemType = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemAddedUser")]
        public long AddedByUserId
        {
            get
            {
                return m_intTaxonomyItemAddedUser;
            }
            set
            {
                m_intTaxonomyItemAddedUser = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemTitle")]
        public string Title
        {
            get
            {
                return m_strTaxonomyItemTitle;
            }
            set
            {
                m_strTaxonomyItemTitle = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemTeaser")]
        public string Teaser
        {
            get
            {
                return m_strTaxonomyItemTeaser;
            }
            set
            {
                m_strTaxonomyItemTeaser = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemQuickLink")]
        public string QuickLink
        {
            get
            {
                return m_strTaxonomyItemQuickLink;
            }
            set
            {
                m_strTaxonomyItemQuickLink = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemAssetInfo")]
        public AssetData AssetInfo
        {
            get
            {
                return m_AssetData;
            }
            set
            {
                m_AssetData = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemEditorLastName")]
        public string EditorLastName
        {
            get
            {
                return m_strTaxonomyItemEditorLastName;
            }
            set
            {
                m_strTaxonomyItemEditorLastName = value;
            }
        }

        /// <summary>
        /// Shares its field with TaxonomyItemEditorFirstName and serializes under that name.
        /// </summary>
        [System.Xml.Serialization.XmlElement("TaxonomyItemEditorFirstName")]
        public string FirstName
        {
            get
            {
                return m_strTaxonomyItemEditorFirstName;
            }
            set
            {
                m_strTaxonomyItemEditorFirstName = value;
            }
        }

        /// <summary>
        /// An auto-property with its own storage. It is not linked to the obsolete string
        /// TaxonomyItemDateModified or to the display-date strings, so each of these must be set on
        /// its own.
        /// </summary>
        [System.Xml.Serialization.XmlElement("TaxonomyItemDateModified")]
        public DateTime DateModified { get; set; }

        /// <summary>
        /// DateCreated also has its own storage and no XmlElement name;
        /// TaxonomyItemDisplayDateCreated is not derived from it.
        /// </summary>
        public DateTime DateCreated { get; set; }

        [System.Xml.Serialization.XmlElement("TaxonomyItemThumbnail")]
        public string Thumbnail
        {
            get
            {
                return m_strTaxonomyItemThumbnail;
            }
            set
            {
                m_strTaxonomyItemThumbnail = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemImage")]
        public string Image
        {
            get
            {
                return m_strTaxonomyItemImage;
            }
            set
            {
                m_strTaxonomyItemImage = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemHtml")]
        public string Html
        {
            get
            {
                return m_strTaxonomyItemHtml;
            }
            set
            {
                m_strTaxonomyItemHtml = value;
            }
        }

        /// <summary>
        /// ObjectType is a raw int, unlike ItemType, which is an enum.
        /// </summary>
        [System.Xml.Serialization.XmlElement("TaxonomyItemObjectType")]
        public int ObjectType
        {
            get
            {
                return m_intTaxonomyObjectType;
            }
            set
            {
                m_intTaxonomyObjectType = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemFilePath")]
        public string FilePath
        {
            get
            {
                return m_strTaxonomyItemFilePath;
            }
            set
            {
                m_strTaxonomyItemFilePath = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemFolderId")]
        public long FolderId
        {
            get
            {
                return m_intTaxonomyItemFolderId;
            }
            set
            {
                m_intTaxonomyItemFolderId = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemGoLiveDate")]
        public DateTime GoLiveDate
        {
            get
            {
                return m_dtTaxonomyItemGoLiveDate;
            }
            set
            {
                m_dtTaxonomyItemGoLiveDate = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemEndDate")]
        public DateTime EndDate
        {
            get
            {
                return m_dtTaxonomyItemEndDate;
            }
            set
            {
                m_dtTaxonomyItemEndDate = value;
            }
        }

        #endregion

        /// <summary>
        /// Each obsolete alias from here on reads and writes the same field as the property named
        /// in its Obsolete message, except where a comment below says otherwise.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use AnalyticsInfo")]
        public Jallavik.Cms.Common.AnalyticsData TaxonomyItemAnalyticsInfo
        {
            get
            {
                return m_analyticsInfo;
            }
            set
            {
                m_analyticsInfo = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Status")]
        public Jallavik.Cms.Common.EkEnumeration.ItemStatus TaxonomyItemStatus
        {
            get
            {
                return m_contentStatus;
            }
            set
            {
                m_contentStatus = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use LanguageId")]
        public int TaxonomyLanguage
        {
            get
            {
                return m_intTaxonomyLanguage;
            }
            set
            {
                m_intTaxonomyLanguage = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use ItemId")]
        public long TaxonomyItemId
        {
            get
            {
                return m_intTaxonomyItemId;
            }
            set
            {
                m_intTaxonomyItemId = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use ItemLanguageId")]
        public int TaxonomyItemLanguage
        {
            get
            {
                return m_intTaxonomyItemLanguage;
            }
            set
            {
                m_intTaxonomyItemLanguage = value;
            }
        }

        /// <summary>
        /// Exposes the enum field as an int. The setter casts without any check, so any int is
        /// stored; setting 99 makes ItemType hold (TaxonomyItemType)99 even if no enum member has
        /// that value.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use ItemType")]
        public int TaxonomyItemType
        {
            get
            {
                return (int)m_intTaxonomyItemType;
            }
            set
            {
                m_intTaxonomyItemType = (Jallavik.Cms.Common.EkEnumeration.TaxonomyItemType)value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use AddedByUserId")]
        public long TaxonomyItemAddedUser
        {
            get
            {
                return m_intTaxonomyItemAddedUser;
            }
            set
            {
                m_intTaxonomyItemAddedUser = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Title")]
        public string TaxonomyItemTitle
        {
            get
            {
                return m_strTaxonomyItemTitle;
            }
            set
            {
                m_strTaxonomyItemTitle = value;
            }
        }
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Teaser")]
        public string TaxonomyItemTeaser
        {
            get
            {
                return m_strTaxonomyItemTeaser;
            }
            set
            {
                m_strTaxonomyItemTeaser = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use QuickLink")]
        public string TaxonomyItemQuickLink
        {
            get
            {
                return m_strTaxonomyItemQuickLink;
            }
            set
            {
                m_strTaxonomyItemQuickLink = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use AssetInfo")]
        public AssetData TaxonomyItemAssetInfo
        {
            get
            {
                return m_AssetData;
            }
            set
            {
                m_AssetData = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use EditorLastName")]
        public string TaxonomyItemEditorLastName
        {
            get
            {
                return m_strTaxonomyItemEditorLastName;
            }
            set
            {
                m_strTaxonomyItemEditorLastName = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use EditorFirstName")]
        public string TaxonomyItemEditorFirstName
        {
            get
            {
                return m_strTaxonomyItemEditorFirstName;
            }
            set
            {
                m_strTaxonomyItemEditorFirstName = value;
            }
        }

        /// <summary>
        /// Unlike the other aliases, this one shares no field with its replacement. It is a string
        /// over m_strTaxonomyItemDateModified, while DateModified is a DateTime auto-property, so a
        /// value set here is not seen through DateModified.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]

        [Obsolete("Use DateModified")]
        public string TaxonomyItemDateModified
        {
            get
            {
                return m_strTaxonomyItemDateModified;
            }
            set
            {
                m_strTaxonomyItemDateModified = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Thumbnail")]
        public string TaxonomyItemThumbnail
        {
            get
            {
                return m_strTaxonomyItemThumbnail;
            }
            set
            {
                m_strTaxonomyItemThumbnail = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Image")]
        public string TaxonomyItemImage
        {
            get
            {
                return m_strTaxonomyItemImage;
            }
            set
            {
                m_strTaxonomyItemImage = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Html")]
        public string TaxonomyItemHtml
        {
            get
            {
                return m_strTaxonomyItemHtml;
            }
            set
            {
                m_strTaxonomyItemHtml = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use ObjectType")]
        public int TaxonomyItemObjectType
        {
            get
            {
                return m_intTaxonomyObjectType;
            }
            set
            {
                m_intTaxonomyObjectType = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use FilePath")]
        public string TaxonomyItemFilePath
        {
            get
            {
                return m_strTaxonomyItemFilePath;
            }
            set
            {
                m_strTaxonomyItemFilePath = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use FolderId")]
        public long TaxonomyItemFolderId
        {
            get
            {
                return m_intTaxonomyItemFolderId;
            }
            set
            {
                m_intTaxonomyItemFolderId = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use GoLiveDate")]
        public DateTime TaxonomyItemGoLiveDate
        {
            get
            {
                return m_dtTaxonomyItemGoLiveDate;
            }
            set
            {
                m_dtTaxonomyItemGoLiveDate = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use EndDate")]
        public DateTime TaxonomyItemEndDate
        {
            get
            {
                return m_dtTaxonomyItemEndDate;
            }
            set
            {
                m_dtTaxonomyItemEndDate = value;
            }
        }

        /// <summary>
        /// The two display-date strings are hidden from editors but not marked obsolete, and no
        /// current property reads or writes their fields.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]

        public string TaxonomyItemDisplayDateCreated
        {
            get
            {
                return m_strTaxonomyItemDisplayDateCreated;
            }
            set
            {
                m_strTaxonomyItemDisplayDateCreated = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]

        public string TaxonomyItemDisplayDateModified
        {
            get
            {
                return m_strTaxonomyItemDisplayDateModified;
            }
            set
            {
                m_strTaxonomyItemDisplayDateModified = value;
            }
        }

        #endregion
    }
}
