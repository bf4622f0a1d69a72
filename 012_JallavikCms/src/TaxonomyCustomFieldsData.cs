/*
 * Carries one named custom field: its name, a CMSDataType type and its value held as text. The
 * type is only stored beside the value; nothing here converts the value or checks it against the
 * type.
 */
namespace Jallavik.Cms
{
    using System;
    using Jallavik.Cms.Common;

    /// <summary>
    /// The data object for TaxonomyCustomFields collection.
    /// </summary>
    [Serializable]
    public class TaxonomyCustomFieldsData
    {

        #region Members

        private string m_strFieldName = string.Empty;
        /// <summary>
        /// New fields default to the Text type, with name and value starting as empty strings.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.CMSDataType m_strFieldType = Jallavik.Cms.Common.EkEnumeration.CMSDataType.Text;
        private string m_strFieldValue = string.Empty;

        #endregion

        #region Properties

        /// <summary>
        /// Get/sets the FieldName
        /// </summary>
        public string FieldName
        {
            get
            {
                return m_strFieldName;
            }
            set
            {
                m_strFieldName = value;
            }
        }
        /// <summary>
        /// Gets/sets the FieldType
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.CMSDataType FieldType
        {
            get
            {
                return m_strFieldType;
            }
            set
            {
                m_strFieldType = value;
            }
        }
        /// <summary>
        /// Gets/sets the FieldValue
        /// </summary>
        public string FieldValue
        {
            get
            {
                return m_strFieldValue;
            }
            set
            {
                m_strFieldValue = value;
            }
        }
        #endregion
    }
}
