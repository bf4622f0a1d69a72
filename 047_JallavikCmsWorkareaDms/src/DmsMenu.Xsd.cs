// The menu's data classes, as xsd.exe generates them from the schema of the XML that
// DmsMenu.GetDmsMenu serializes (namespace http://www.vendor.example/cms/workarea/dms/dmsmenu) and
// that the DmsMenu/xslt stylesheets read.
namespace Jallavik.Cms.Workarea.Dms
{
    using System.Xml.Serialization;

    [System.SerializableAttribute()]
    [XmlTypeAttribute(AnonymousType = true, Namespace = "http://www.vendor.example/cms/workarea/dms/dmsmenu")]
    [XmlRootAttribute(Namespace = "http://www.vendor.example/cms/workarea/dms/dmsmenu", IsNullable = false)]
    public partial class jallavik
    {
        /// <summary>
        /// Null by default; XmlSerializer then leaves the dmsMenu child element out of the root.
        /// </summary>
        private jallavikDmsMenu dmsMenuField;

        /// <summary>
        /// With no XmlElement attribute, it is written as a child element named after the property,
        /// in the root's namespace.
        /// </summary>
        public jallavikDmsMenu dmsMenu
        {
            get { return this.dmsMenuField; }
            set { this.dmsMenuField = value; }
        }
    }

    [System.SerializableAttribute()]
    [XmlTypeAttribute(AnonymousType = true, Namespace = "http://www.vendor.example/cms/workarea/dms/dmsmenu")]
    public partial class jallavikDmsMenu
    {
        private dmsContentItem dmsContentItemField;
        private jallavikDmsMenuMenuType menuTypeField;

        /// <summary>
        /// Written as one dmsContentItem child element, and left out when null.
        /// </summary>
        public dmsContentItem dmsContentItem
        {
            get { return this.dmsContentItemField; }
            set { this.dmsContentItemField = value; }
        }

        /// <summary>
        /// Written as an attribute whose text is the enum member's name, e.g. menuType="Taxonomy".
        /// There is no Specified flag or default-value attribute, so it is always written, and an
        /// unset value comes out as Workarea, the member with value 0.
        /// </summary>
        [XmlAttributeAttribute()]
        public jallavikDmsMenuMenuType menuType
        {
            get { return this.menuTypeField; }
            set { this.menuTypeField = value; }
        }
    }

    /// <summary>
    /// The member names are the exact attribute text in the XML, so renaming or removing one
    /// changes that XML. Reading a value not listed here makes XmlSerializer throw.
    /// </summary>
    [System.SerializableAttribute()]
    [XmlTypeAttribute(AnonymousType = true, Namespace = "http://www.vendor.example/cms/workarea/dms/dmsmenu")]
    public enum jallavikDmsMenuMenuType
    {
        Workarea,
        CommunityGroup,
        CommunityUser,
        Favorites,
        Taxonomy,
    }

    [System.SerializableAttribute()]
    [XmlTypeAttribute(Namespace = "http://www.vendor.example/cms/workarea/dms/dmsmenu")]
    public partial class dmsContentItem
    {
        private dmsMenuItem[] dmsMenuItemField;
        private string idField;
        private string titleField;
        private bool publishedField;
        private dmsContentItemStatus statusField;
        private string contentTypeField;
        private string contentSubTypeField;
        private string languageIdField;
        private string languageLabelField;

        /// <summary>
        /// XmlElement on an array writes each item as its own dmsMenuItem element directly inside
        /// dmsContentItem, with no wrapper element. A null array writes none, and on reading the
        /// items come back in document order.
        /// </summary>
        [XmlElementAttribute("dmsMenuItem")]
        public dmsMenuItem[] dmsMenuItem
        {
            get { return this.dmsMenuItemField; }
            set { this.dmsMenuItemField = value; }
        }

        /// <summary>
        /// Like the other string attributes here, it is left out of the XML when null.
        /// </summary>
        [XmlAttributeAttribute()]
        public string id
        {
            get { return this.idField; }
            set { this.idField = value; }
        }

        [XmlAttributeAttribute()]
        public string title
        {
            get { return this.titleField; }
            set { this.titleField = value; }
        }

        /// <summary>
        /// A bool attribute is always written, as "true" or "false"; when never set it is false.
        /// </summary>
        [XmlAttributeAttribute()]
        public bool published
        {
            get { return this.publishedField; }
            set { this.publishedField = value; }
        }

        /// <summary>
        /// Always written; when never set it is approved, the member with value 0.
        /// </summary>
        [XmlAttributeAttribute()]
        public dmsContentItemStatus status
        {
            get { return this.statusField; }
            set { this.statusField = value; }
        }

        [XmlAttributeAttribute()]
        public string contentType
        {
            get { return this.contentTypeField; }
            set { this.contentTypeField = value; }
        }

        [XmlAttributeAttribute()]
        public string contentSubType
        {
            get { return this.contentSubTypeField; }
            set { this.contentSubTypeField = value; }
        }

        [XmlAttributeAttribute()]
        public string languageId
        {
            get { return this.languageIdField; }
            set { this.languageIdField = value; }
        }

        [XmlAttributeAttribute()]
        public string languageLabel
        {
            get { return this.languageLabelField; }
            set { this.languageLabelField = value; }
        }
    }

    /// <summary>
    /// As with the other enums, the camel-case member names are the exact attribute values, e.g.
    /// status="pendingGoLiveDate".
    /// </summary>
    [System.SerializableAttribute()]
    [XmlTypeAttribute(Namespace = "http://www.vendor.example/cms/workarea/dms/dmsmenu")]
    public enum dmsContentItemStatus
    {
        approved,
        checkedIn,
        checkedOut,
        submittedForApproval,
        markedForDeletion,
        pendingGoLiveDate,
        awaitingCompletionOfAssociatedTasks,
        pendingDeletion,
    }

    [System.SerializableAttribute()]
    [XmlTypeAttribute(Namespace = "http://www.vendor.example/cms/workarea/dms/dmsmenu")]
    public partial class dmsMenuItem
    {
        private string labelField;
        private string hrefField;
        private string onclickField;
        private string toolTipField;
        private dmsMenuItemMenuItemType menuItemTypeField;
        private string groupField;
        private string orderField;

        /// <summary>
        /// label, href, onclick and toolTip carry no attribute marker, so each is a child element
        /// of dmsMenuItem. They are written in declaration order and left out when null.
        /// </summary>
        public string label
        {
            get { return this.labelField; }
            set { this.labelField = value; }
        }

        public string href
        {
            get { return this.hrefField; }
            set { this.hrefField = value; }
        }

        public string onclick
        {
            get { return this.onclickField; }
            set { this.onclickField = value; }
        }

        public string toolTip
        {
            get { return this.toolTipField; }
            set { this.toolTipField = value; }
        }

        /// <summary>
        /// Always written, so an item whose type was never set reads as DmsMenuView, value 0.
        /// </summary>
        [XmlAttributeAttribute()]
        public dmsMenuItemMenuItemType menuItemType
        {
            get { return this.menuItemTypeField; }
            set { this.menuItemTypeField = value; }
        }

        /// <summary>
        /// Held as a string against the schema type xs:integer, which has no size limit. The caller
        /// must supply integer text such as "3", and null leaves the attribute out.
        /// </summary>
        [XmlAttributeAttribute(DataType = "integer")]
        public string group
        {
            get { return this.groupField; }
            set { this.groupField = value; }
        }

        /// <summary>
        /// Same rule as group: integer text in a string, and no attribute when null.
        /// </summary>
        [XmlAttributeAttribute(DataType = "integer")]
        public string order
        {
            get { return this.orderField; }
            set { this.orderField = value; }
        }
    }

    /// <summary>
    /// The member names are the menuItemType attribute values the XML carries.
    /// </summary>
    [System.SerializableAttribute()]
    [XmlTypeAttribute(AnonymousType = true, Namespace = "http://www.vendor.example/cms/workarea/dms/dmsmenu")]
    public enum dmsMenuItemMenuItemType
    {
        DmsMenuView,
        DmsMenuViewProperties,
        DmsMenuViewHistory,
        DmsMenuViewInMicrosoftOffice,
        DmsMenuViewAnalytics,
        DmsMenuEdit,
        DmsMenuEditProperties,
        DmsMenuEditLayout,
        DmsMenuEditInMicrosoftOffice,
        DmsMenuCheckIn,
        DmsMenuForceCheckIn,
        DmsMenuRequestCheckIn,
        DmsMenuCheckOutAndSaveAs,
        DmsMenuSaveAs,
        DmsMenuSubmit,
        DmsMenuPublish,
        DmsMenuApprove,
        DmsMenuDecline,
        DmsMenuDelete,
        DmsMenuCopy,
        DmsMenuDistribute,
        DmsMenuSync,
        DmsMenuUpdateFromDxH,
        DmsMenuRotateCW,
        DmsMenuRotateCCW,
    }
}
