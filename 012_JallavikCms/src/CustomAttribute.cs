namespace Jallavik.Cms
{
    using System;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    [Serializable()]
    public class CustomAttribute : CmsData<CustomAttribute>
    {
        #region Member Variables
        private string m_Name = "";
        /// <summary>
        /// Value starts as an empty string rather than null, so ToString on a new attribute does
        /// not throw.
        /// </summary>
        private object m_Value = "";
        private long m_iDataID = 0;
        /// <summary>
        /// The language defaults to 1033 and TagType to -1.
        /// </summary>
        private int m_Language = 1033;
        private bool m_Required = false;
        /// <summary>
        /// Starts true; only the list's lookups set it false, on placeholders for missing names.
        /// </summary>
        private bool m_bDoesAtrributeExist = true;
        private EkEnumeration.CustomAttributeValueTypes m_ValueType;
        private int m_TagType = -1;
        private bool m_bIsList = false;
        private bool m_bIsDisplayedInJallavikExplorer;
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the value of the ID atribute in the CustomAttribute class
        /// </summary>
        [Obsolete("Deprecated in 8.5.  Use Id.")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public string ID { get { return Id.ToString(); } set { Id = long.Parse(value); } }

        /// <summary>
        /// Gets or sets the value of the ID atribute in the CustomAttribute class
        /// </summary>
        public long PropertyValueId { get { return this.m_iDataID; } set { this.m_iDataID = value; } }

        /// <summary>
        /// Gets or sets the value of the ID atribute in the CustomAttribute class
        /// </summary>
        [Obsolete("Deprecated in 8.5.  Use PropertyId")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public long DataID { get { return this.m_iDataID; } set { this.m_iDataID = value; } }

        /// <summary>
        /// Gets or sets the name attribute in the CustomAttribute class
        /// </summary>
        public string Name { get { return m_Name; } set { m_Name = value; } }

        /// <summary>
        /// Gets or sets the value attribute in the CustomAttribute class
        /// </summary>
        public object Value { get { return m_Value; } set { m_Value = value; } }

        /// <summary>
        /// Gets or sets the value type of the attribute.  This type needs to be set when the value is 
        /// set so the xslt item generate correctly.
        /// </summary>
        public EkEnumeration.CustomAttributeValueTypes ValueType { get { return this.m_ValueType; } set { this.m_ValueType = value; } }

        /// <summary>
        /// Gets or sets the required attribute in the CustomAttribute class
        /// </summary>
        [Obsolete("Deprecated in 8.5.  Use IsRequired")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool Required { get { return this.m_Required; } set { this.m_Required = value; } }

        /// <summary>
        /// Gets or sets the required attribute in the CustomAttribute class
        /// </summary>
        public bool IsRequired { get { return this.m_Required; } set { this.m_Required = value; } }

        /// <summary>
        /// Gets or sets the Language attribute in the CustomAttribute class
        /// </summary>
        public int Language { get { return this.m_Language; } set { this.m_Language = value; } }

        /// <summary>
        /// Gets or sets the TagType attribute in the CustomAttribute class
        /// </summary>
        public int TagType { get { return m_TagType; } set { m_TagType = value; } }

        /// <summary>
        /// Gets or sets the IsList attribute in the CustomAttribute class
        /// </summary>
        public bool IsList { get { return m_bIsList; } set { m_bIsList = value; } }

        /// <summary>
        /// Gets or sets the IsDisplayedInJallavikExplorer attribute in the CustomAttribute class
        /// </summary>
        [Obsolete("Deprecated in 8.5.")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool IsDisplayedInJallavikExplorer { get { return m_bIsDisplayedInJallavikExplorer; } set { m_bIsDisplayedInJallavikExplorer = value; } }

        /// <summary>
        /// Gets or sets the DoesAtrributeExist attribute in the CustomAttribute class
        /// </summary>
        public bool DoesAtrributeExist { get { return m_bDoesAtrributeExist; } set { m_bDoesAtrributeExist = value; } }

        #endregion
    }
}
