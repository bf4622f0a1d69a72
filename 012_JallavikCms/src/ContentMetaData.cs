/*
 * ContentMetaData holds one metadata field definition as a set of properties, many of them in
 * pairs where an obsolete name and its replacement read and write the same private field. The
 * DataType property stores its value as a lowercase string in m_strTitle, which the obsolete Title
 * property also exposes. DataTypeMap and GetDataType convert between the enum and that string in
 * both directions. The BlogMetaType setter keeps the read-only IsMetadataBlog flag in step with
 * the stored number. CompareTo orders instances by Name, ignoring case, so lists of them can be
 * sorted.
 */
namespace Jallavik.Cms
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Jallavik.Cms.Common;

    using Microsoft.Practices.EnterpriseLibrary.Validation;

    using Jallavik.Cms.Interfaces.Context;
    using System.ComponentModel;

    /// <summary>
    /// A row of data from the Data Design's Metadata table.
    /// </summary>
    [Serializable]
    public class ContentMetaData : CmsData<ContentMetaData>, System.IComparable
    {
        #region Members

        /// <summary>
        /// The string fields start as empty strings rather than null, so an unset instance returns
        /// "" from its getters unless a caller assigns null.
        /// </summary>
        private string m_strText = "";
        private string m_strTypeName = "";
        private string m_strTitle = "";
        private string m_strDefault = "";
        /// <summary>
        /// Defaults to a semicolon; Separator and the obsolete Separater both read and write this
        /// one field.
        /// </summary>
        private string m_strSeparator = ";";
        private string m_strSelectableText = "";

        private bool m_bRequired = false;
        /// <summary>
        /// Has no initializer, so it starts at 0, and Type casts that 0 to whichever
        /// ContentMetadataType member has that value.
        /// </summary>
        private int m_intTagType;
        private bool m_bEditable = false;
        private bool m_bCaseSensitive = false;
        private bool m_bRemoveDuplicate = false;
        private bool m_bAllowSearch = false;
        private bool m_bMetaDisplay = false;
        private int m_intLanguage = -1;
        private bool m_bSelectableOnly = false;
        private bool m_bAllowMulti = false;
        /// <summary>
        /// This int and m_ObjectType below are independent: setting the obsolete ObjectType does
        /// not change MetaDataObjectType, and setting MetaDataObjectType does not change
        /// ObjectType.
        /// </summary>
        private int m_intObjectType = -1;
        private Jallavik.Cms.Common.EkEnumeration.MetaDataType m_ObjectType = Common.EkEnumeration.MetaDataType.Content;
        private bool m_bMetaDisplayEE = false;
        /// <summary>
        /// These two fields are changed together only through the BlogMetaType setter, which is the
        /// sole writer of m_bIsMetadataBlog.
        /// </summary>
        private int m_intBlogMetaType = 0;
        private bool m_bIsMetadataBlog = false;

        #endregion

        #region Public Properties
        /// <summary>
        /// Second of what used to serve as an abstract Id, but since that concept no longer exists, this Id is
        /// just another field.
        /// </summary>
        [Obsolete("Deprecated in version 8.5.  Use Id property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long TypeId { get { return this.Id; } set { this.Id = value; } }
        /// <summary>
        /// Metadata text as it appears on the page, typically capitalized.
        /// </summary>
        public string Text { get { return this.m_strText; } set { this.m_strText = value; } }
        /// <summary>
        /// Metadata Name as it appears in the metadata table.
        /// </summary>
        [Obsolete("Deprecated in version 8.5.  Use Name property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string TypeName { get { return this.m_strTypeName; } set { this.m_strTypeName = value; } }
        /// <summary>
        /// Shares m_strTypeName with the obsolete TypeName, so a value set through either name is
        /// returned by both.
        /// </summary>
        public string Name { get { return this.m_strTypeName; } set { this.m_strTypeName = value; } }
        /// <summary>
        /// Metadata title
        /// </summary>
        [Obsolete("Deprecated in version 8.5.  Use DataType property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string Title { get { return this.m_strTitle; } set { this.m_strTitle = value; } }

        /// <summary>
        /// The value is kept as a string in m_strTitle, so assigning "date" through the obsolete
        /// Title makes this property return DateTime.
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.ContentMetadataDataType DataType
        {
            get
            {
                // The lookup is an exact, case-sensitive match, so "Date", an empty string or any
                // unmapped text all come back as Text.
                return this.GetDataType(this.m_strTitle);
            }
            set
            {
                // The indexer throws KeyNotFoundException for any enum value that is not one of
                // the twelve keys in the map, such as an integer cast to the enum type.
                this.m_strTitle = this.DataTypeMap()[value];
            }
        }

        /// <summary>
        /// Metadata type
        /// </summary>
        [Obsolete("Deprecated in version 8.5.  Use Type property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int TagType { get { return this.m_intTagType; } set { this.m_intTagType = value; } }
        public Jallavik.Cms.Common.EkEnumeration.ContentMetadataType Type
        {
            // The cast performs no range check, so any integer stored through TagType comes back
            // as an enum value, even one with no named member.
            get { return (Jallavik.Cms.Common.EkEnumeration.ContentMetadataType)this.m_intTagType; }
            set { this.m_intTagType = (int)value; }
        }

        /// <summary>
        /// Shares m_strDefault with the obsolete DefaultText.
        /// </summary>
        public string DefaultValue { get { return this.m_strDefault; } set { this.m_strDefault = value; } }

        /// <summary>
        /// Metadata default text
        /// </summary>
        [Obsolete("Deprecated in version 8.5.  Use DefaultValue property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string DefaultText { get { return this.m_strDefault; } set { this.m_strDefault = value; } }

        public bool Required { get { return this.m_bRequired; } set { this.m_bRequired = value; } }

        [Obsolete("Deprected in 8.5.  Use Separator.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string Separater { get { return this.m_strSeparator; } set { this.m_strSeparator = value; } }

        public string Separator { get { return this.m_strSeparator; } set { this.m_strSeparator = value; } }

        /// <summary>
        /// Whether metadata field is case sensitive
        /// </summary>
        public bool CaseSensitive { get { return this.m_bCaseSensitive; } set { this.m_bCaseSensitive = value; } }
        /// <summary>
        /// Whether metadata duplicates should be removed
        /// </summary>
        public bool RemoveDuplicate { get { return this.m_bRemoveDuplicate; } set { this.m_bRemoveDuplicate = value; } }

        /// <summary>
        /// Whether metadata field is a search field
        /// </summary>
        [Obsolete("Deprecated in version 8.5.  Use IsSearchAllowed property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool SearchAllowed { get { return this.m_bAllowSearch; } set { this.m_bAllowSearch = value; } }
        /// <summary>
        /// Shares m_bAllowSearch with the obsolete SearchAllowed.
        /// </summary>
        public bool IsSearchAllowed { get { return this.m_bAllowSearch; } set { this.m_bAllowSearch = value; } }

        /// <summary>
        /// Whether metadata field is editable
        /// </summary>
        [Obsolete("Deprecated in version 8.5.  Use IsEditable property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool Editable { get { return this.m_bEditable; } set { this.m_bEditable = value; } }
        /// <summary>
        /// Shares m_bEditable with the obsolete Editable.
        /// </summary>
        public bool IsEditable { get { return this.m_bEditable; } set { this.m_bEditable = value; } }
        /// <summary>
        /// Whether metadata field can be displayed
        /// </summary>
        [Obsolete("Deprecated in version 8.5.  Use IsDisplayable property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool MetaDisplay { get { return this.m_bMetaDisplay; } set { this.m_bMetaDisplay = value; } }
        /// <summary>
        /// Shares m_bMetaDisplay with the obsolete MetaDisplay; MetaDisplayEE uses a separate
        /// field.
        /// </summary>
        public bool IsDisplayable { get { return this.m_bMetaDisplay; } set { this.m_bMetaDisplay = value; } }
        /// <summary>
        /// Metadata language ID
        /// </summary>
        public int Language { get { return this.m_intLanguage; } set { this.m_intLanguage = value; } }
        /// <summary>
        /// Metadata selectable text
        /// </summary>
        public string SelectableText { get { return this.m_strSelectableText; } set { this.m_strSelectableText = value; } }
        [Obsolete("Deprecated in version 8.5.  Use AllowMultiple property instead")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool AllowMulti { get { return this.m_bAllowMulti; } set { this.m_bAllowMulti = value; } }
        /// <summary>
        /// Shares m_bAllowMulti with the obsolete AllowMulti.
        /// </summary>
        public bool AllowMultiple { get { return this.m_bAllowMulti; } set { this.m_bAllowMulti = value; } }
        /// <summary>
        /// Whether metadata field can only select a value
        /// </summary>
        public bool IsSelectableOnly { get { return this.m_bSelectableOnly; } set { this.m_bSelectableOnly = value; } }

        /// <summary>
        /// Backed by its own field, which nothing else in this class reads or writes.
        /// </summary>
        public bool MetaDisplayEE { get { return this.m_bMetaDisplayEE; } set { this.m_bMetaDisplayEE = value; } }

        [Obsolete("Please Use MetaDataObjectType")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int ObjectType { get { return this.m_intObjectType; } set { this.m_intObjectType = value; } }

        /// <summary>
        /// Has no setter; its value only changes as a side effect of assigning BlogMetaType.
        /// </summary>
        [Obsolete("Please Use MetaDataObjectType")]
        public bool IsMetadataBlog { get { return this.m_bIsMetadataBlog; } }

        [Obsolete("Please Use MetaDataObjectType")]
        public int BlogMetaType
        {
            get
            {
                return this.m_intBlogMetaType;
            }
            set
            {
                // Only positive values mark the field as blog metadata: 3 sets the flag to true,
                // while 0 or -1 set it to false.
                if (value > 0)
                {
                    this.m_bIsMetadataBlog = true;
                }
                else
                {
                    this.m_bIsMetadataBlog = false;
                }
                // The number is stored as given, including zero and negative values.
                this.m_intBlogMetaType = value;
            }
        }

        public Jallavik.Cms.Common.EkEnumeration.MetaDataType MetaDataObjectType { get { return this.m_ObjectType; } set { this.m_ObjectType = value; } }

        #endregion

        #region Public Methods
        /// <summary>
        /// Adds nothing to the base validation and returns its results unchanged.
        /// </summary>
        public override ValidationResults Validate()
        {
            return base.Validate();
        }

        #region Private Methods
        /// <summary>
        /// Builds a new dictionary on every call, and both directions of the DataType property use
        /// it. A new enum member therefore needs an entry here before DataType can be assigned that
        /// value.
        /// </summary>
        private Dictionary<Jallavik.Cms.Common.EkEnumeration.ContentMetadataDataType, string> DataTypeMap()
        {
            return new Dictionary<Jallavik.Cms.Common.EkEnumeration.ContentMetadataDataType, string>()
            {
                {  Common.EkEnumeration.ContentMetadataDataType.Text, "text" },
                {  Common.EkEnumeration.ContentMetadataDataType.Number, "number" },
                {  Common.EkEnumeration.ContentMetadataDataType.Byte, "byte" },
                {  Common.EkEnumeration.ContentMetadataDataType.Double, "double" },
                {  Common.EkEnumeration.ContentMetadataDataType.Float, "float" },
                {  Common.EkEnumeration.ContentMetadataDataType.Int32, "integer" },
                {  Common.EkEnumeration.ContentMetadataDataType.Long, "long" },
                {  Common.EkEnumeration.ContentMetadataDataType.Short, "short" },
                {  Common.EkEnumeration.ContentMetadataDataType.DateTime, "date" },
                {  Common.EkEnumeration.ContentMetadataDataType.StronglyTypedMDSelect, "select1" },
                {  Common.EkEnumeration.ContentMetadataDataType.WeaklyTypedMDSelect, "select" },
                {  Common.EkEnumeration.ContentMetadataDataType.Boolean, "boolean" }
            };
        }
        private Jallavik.Cms.Common.EkEnumeration.ContentMetadataDataType GetDataType(string value)
        {
            // Text is the fallback returned when no map entry matches the stored string.
            Jallavik.Cms.Common.EkEnumeration.ContentMetadataDataType type = Jallavik.Cms.Common.EkEnumeration.ContentMetadataDataType.Text;
            Dictionary<Jallavik.Cms.Common.EkEnumeration.ContentMetadataDataType, string> mapping = this.DataTypeMap();
            // The keys are scanned in order, and no two keys share a string, so at most one key
            // can match.
            foreach (Jallavik.Cms.Common.EkEnumeration.ContentMetadataDataType key in mapping.Keys)
            {
                if (mapping[key] == value)
                {
                    type = key;
                    break;
                }
            }
            return type;
        }
        /// <summary>
        /// If obj is not a ContentMetaData, the cast throws InvalidCastException. If obj is null,
        /// the cast succeeds and reading Name throws NullReferenceException.
        /// </summary>
        public int CompareTo(object obj)
        {
            ContentMetaData objMetadata = (ContentMetaData)obj;
            // The comparison ignores case under the current culture, so "alpha" sorts before
            // "Beta" and the result is negative. A null Name sorts before any non-null Name.
            return string.Compare(this.Name, objMetadata.Name, true);
        }
        #endregion
        #endregion
    }
}
