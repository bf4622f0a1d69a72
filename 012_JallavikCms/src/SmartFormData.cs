using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    #region SmartFormConfigurationData
    /// <summary>
    /// Represents the metadata (e.g. design parameters) for a SmartForm.
    /// </summary>
    [Serializable]
    public class SmartFormConfigurationData : CmsData<SmartFormConfigurationData>
    {
        #region Members
        private string m_strSmartformTitle;
        private string m_strSmartformDescription;
        private string m_strEditXslt;
        private string m_strSaveXslt;
        private string m_strXslt1;
        private string m_strXslt2;
        private string m_strXslt3;
        private string m_strXslt4;
        private string m_strXslt5;
        /// <summary>
        /// Despite the bool-style name this is an int; see DefaultXslt.
        /// </summary>
        private int m_boolDefaultXslt;
        private string m_strXmlSchema;
        private string m_strXmlNameSpace;
        private string m_strXmlAdvConfig;
        private string m_strPhysicalPath;
        private string m_strLogicalPath;
        private string m_strFieldList;
        private string m_strPackageXslt;
        private string m_strPackageDisplayXslt;
        /// <summary>
        /// Combined with SecondType, this classifies the configuration.
        /// </summary>
        private EkEnumeration.XmlConfigType m_nType;
        private EkEnumeration.CatalogEntryType m_nSecondType;
        private UserData m_userinfo;
        #endregion
        #region properties
        /// <summary>
        /// Gets or sets the name of the smart form
        /// </summary>
        public string SmartformTitle
        {
            get
            {
                return m_strSmartformTitle;
            }
            set
            {
                m_strSmartformTitle = value;
            }
        }
        /// <summary>
        /// Gets or sets the description of the smart form.
        /// </summary>
        public string SmartformDescription
        {
            get
            {
                return m_strSmartformDescription;
            }
            set
            {
                m_strSmartformDescription = value;
            }
        }
        /// <summary>
        /// Gets or sets the XSLT 1 to use during the publishing of content that uses this metadata.
        /// </summary>
        public string Xslt1
        {
            get
            {
                return m_strXslt1;
            }
            set
            {
                m_strXslt1 = value;
            }
        }
        /// <summary>
        /// Gets or sets the XSLT 2 to use during the publishing of content that uses this metadata.
        /// </summary>
        public string Xslt2
        {
            get
            {
                return m_strXslt2;
            }
            set
            {
                m_strXslt2 = value;
            }
        }
        /// <summary>
        /// Gets or sets the XSLT 3 to use during the publishing of content that uses this metadata.
        /// </summary>
        public string Xslt3
        {
            get
            {
                return m_strXslt3;
            }
            set
            {
                m_strXslt3 = value;
            }
        }
        /// <summary>
        /// Gets or sets the XSLT 4 to use during the publishing of content that uses this metadata.
        /// </summary>
        public string Xslt4
        {
            get
            {
                return m_strXslt4;
            }
            set
            {
                m_strXslt4 = value;
            }
        }
        /// <summary>
        /// Gets or sets the XSLT 5 to use during the publishing of content that uses this metadata.
        /// </summary>
        public string Xslt5
        {
            get
            {
                return m_strXslt5;
            }
            set
            {
                m_strXslt5 = value;
            }
        }
        /// <summary>
        /// Gets or sets the XML schema that defines the structure of content that uses this metadata.
        /// </summary>
        public string XmlSchema
        {
            get
            {
                return m_strXmlSchema;
            }
            set
            {
                m_strXmlSchema = value;
            }
        }
        /// <summary>
        /// Gets or sets whether the first XSLT in the list of assigned XSLT is the default.
        /// </summary>
        public int DefaultXslt
        {
            get
            {
                return m_boolDefaultXslt;
            }
            set
            {
                m_boolDefaultXslt = value;
            }
        }
        /// <summary>
        /// Gets or sets the physical folder path of a content block element.
        /// </summary>
        public string PhysicalPath
        {
            get
            {
                return m_strPhysicalPath;
            }
            set
            {
                m_strPhysicalPath = value;
            }
        }
        /// <summary>
        /// Gets or sets the logical folder path of a content block element.
        /// </summary>
        public string LogicalPath
        {
            get
            {
                return m_strLogicalPath;
            }
            set
            {
                m_strLogicalPath = value;
            }
        }
        /// <summary>
        /// Gets or sets the query field names to return from a Get Taxonomy Items by Category request.
        /// </summary>
        public string FieldList
        {
            get
            {
                return m_strFieldList;
            }
            set
            {
                m_strFieldList = value;
            }
        }
        /// <summary>
        /// Gets or sets the XSL used to package the form's data for storage in the database.
        /// </summary>
        public string PackageXslt
        {
            get
            {
                return m_strPackageXslt;
            }
            set
            {
                m_strPackageXslt = value;
            }
        }
        /// <summary>
        /// Gets or sets the XSL used to compose XML with the package created by PackageXslt.
        /// </summary>
        public string PackageDisplayXslt
        {
            get
            {
                return m_strPackageDisplayXslt;
            }
            set
            {
                m_strPackageDisplayXslt = value;
            }
        }
        /// <summary>
        /// Gets or sets XML configuration type.
        /// </summary>
        public EkEnumeration.XmlConfigType Type
        {
            get
            {
                return m_nType;
            }
            set
            {
                m_nType = value;
            }
        }
        /// <summary>
        /// Gets or sets classification of the SmartForm
        /// </summary>
        /// <remarks>Null or CatalogEntryType.Asset for a "generic" SmartForm, and Metadata for metadata</remarks>
        public EkEnumeration.CatalogEntryType SecondType
        {
            get
            {
                return m_nSecondType;
            }
            set
            {
                m_nSecondType = value;
            }
        }
        #endregion properties
        /// <summary>
        /// Checks whether all required properties are populated
        /// </summary>
        /// <returns></returns>
        public override Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults Validate()
        {
            Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults vr = new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults();

            // A null title and an empty title are both rejected, but a title of only spaces
            // passes.
            if (string.IsNullOrEmpty(this.SmartformTitle))
            {
                // The message text comes from GetMessage with this key, so the wording follows the
                // resource lookup, not this string.
                vr.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(GetMessage("smartform title required"), this, null, null, null));
            }
            return vr;
        }

    }
    #endregion SmartFormConfigurationData
    #region SmartFormIndexFieldData
    /// <summary>
    /// Represents the definition of a field that can be indexed for searching with a Criteria object.
    /// </summary>
    [Serializable]
    public class SmartFormIndexFieldData : CmsData<SmartFormIndexFieldData>
    {
        /// <summary>
        /// Gets or sets the XPath of the form XML element that conatins indexable information.
        /// </summary>
        public string XPath
        {
            get;
            set;
        }
        /// <summary>
        /// Gets or sets the data type of the XML element.
        /// </summary>
        public string DataType
        {
            get;
            set;
        }
        /// <summary>
        /// Gets or sets the display type of the indexable field.
        /// </summary>
        public Int32 XmlSearchDisplayType { get; set; }
        /// <summary>
        /// Gets or sets the labels for different language identifiers.
        /// </summary>
        public List<SmartFormIndexFieldLabel> Labels
        {
            get;
            set;
        }
    }
    #endregion
    #region SmartFormIndexFieldLabel
    /// <summary>
    /// Represents information about the label for a given langauge.
    /// </summary>
    [Serializable]
    public class SmartFormIndexFieldLabel
    {
        /// <summary>
        /// Gets or sets the wording of the label.
        /// </summary>
        public string Label
        {
            get;
            set;
        }
        /// <summary>
        /// Gets or sets the language identifier of the label.
        /// </summary>
        public int Language
        {
            get;
            set;
        }
    }
    #endregion
}
