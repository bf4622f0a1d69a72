/*
 * Holds one taxonomy node's data as plain fields. Each field is exposed through a current
 * property, and most also have a hidden obsolete alias that reads and writes the same field, so a
 * value set through either name is seen through both. Most current properties carry XmlElement
 * names with the Taxonomy prefix, so XML written through Name, LanguageId and the rest uses
 * element names such as TaxonomyName and TaxonomyLanguage. Validate is the only logic: it reads
 * Name, TaxonomyType, TemplateName, TemplateId and Image as they stand and returns every rule the
 * object breaks, or an empty result set when none fail.
 */
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Jallavik.Cms
{
    /// <summary>
    /// Overrides Id and Validate from CmsData&lt;TaxonomyBaseData&gt;; TaxonomyData in this
    /// document builds on it by inheritance and keeps all of these fields.
    /// </summary>
    [Serializable]
    public class TaxonomyBaseData : CmsData<TaxonomyBaseData>
    {

        #region Properties

        /// <summary>
        /// Holds no default, so Name is null until it is set; Validate skips the name check then.
        /// </summary>
        private string m_strTaxonomyName;
        /// <summary>
        /// Image, CategoryUrl and Description start empty rather than null; for Image this means a
        /// freshly built Locale node passes the image test in Validate.
        /// </summary>
        private string m_strTaxonomyImage = string.Empty;
        private string m_strCategoryUrl = string.Empty;
        private int m_intTaxonomyLanguage;
        private string m_strTaxonomyDescription = string.Empty;
        private long m_intTaxonomyParentId;
        private int m_intTaxonomyLevel;
        /// <summary>
        /// Path, IdPath and LanguageName have no initializer and stay null until set, unlike the
        /// empty-string fields around them.
        /// </summary>
        private string m_strTaxonomyPath;
        private string m_strTaxonomyIdPath;
        /// <summary>
        /// CreateDate reads as DateTime.MinValue until set, since this field has no initializer.
        /// </summary>
        private DateTime m_dtTaxonomyDateCreated;
        private int m_intTaxonomyItemCount;
        private string m_strTaxonomyLanguageName;
        private long m_intTemplateId;
        /// <summary>
        /// Starts as "" so that, with TemplateId at its default 0, a new Locale node breaks neither
        /// template test in Validate.
        /// </summary>
        private string m_strTaxonomyTemplate = "";
        private long m_intTemplateInheritedFrom;
        private bool m_bTemplateInherited;
        private bool m_bHasChildren;
        /// <summary>
        /// Visible is the only flag that starts true; HasChildren and TemplateInherited start
        /// false.
        /// </summary>
        private bool m_bVisible = true;
        /// <summary>
        /// Holds the enum's zero value until set; Validate applies its extra rule only when this is
        /// Locale.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.TaxonomyType m_intTaxonomyType;

        /// <summary>
        /// TaxonomyId has no field of its own: it forwards to Id, so both names read and write one
        /// value.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long TaxonomyId
        {
            get
            {
                return this.Id;
            }
            set
            {
                this.Id = value;
            }
        }

        /// <summary>
        /// Obsolete aliases like this one share their backing field with the current property named
        /// in the Obsolete message, here IdPath, so setting either changes both.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use IdPath")]
        public string TaxonomyIdPath
        {
            get
            {
                return m_strTaxonomyIdPath;
            }
            set
            {
                m_strTaxonomyIdPath = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Name")]
        public string TaxonomyName
        {
            get
            {
                return m_strTaxonomyName;
            }
            set
            {
                m_strTaxonomyName = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Image")]
        public string TaxonomyImage
        {
            get
            {
                return m_strTaxonomyImage;
            }
            set
            {
                m_strTaxonomyImage = value;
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
        [Obsolete("Use LanguageName")]
        public string TaxonomyLanguageName
        {
            get
            {
                return m_strTaxonomyLanguageName;
            }
            set
            {
                m_strTaxonomyLanguageName = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Description")]
        public string TaxonomyDescription
        {
            get
            {
                return m_strTaxonomyDescription;
            }
            set
            {
                m_strTaxonomyDescription = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use ParentId")]
        public long TaxonomyParentId
        {
            get
            {
                return m_intTaxonomyParentId;
            }
            set
            {
                m_intTaxonomyParentId = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Level")]
        public int TaxonomyLevel
        {
            get
            {
                return m_intTaxonomyLevel;
            }
            set
            {
                m_intTaxonomyLevel = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use Path")]
        public string TaxonomyPath
        {
            get
            {
                return m_strTaxonomyPath;
            }
            set
            {
                m_strTaxonomyPath = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use CreateDate")]
        public DateTime TaxonomyCreatedDate
        {
            get
            {
                return m_dtTaxonomyDateCreated;
            }
            set
            {
                m_dtTaxonomyDateCreated = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use ItemCount")]
        public int TaxonomyItemCount
        {
            get
            {
                return m_intTaxonomyItemCount;
            }
            set
            {
                m_intTaxonomyItemCount = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use HasChildren")]
        public bool TaxonomyHasChildren
        {
            get
            {
                return m_bHasChildren;
            }
            set
            {
                m_bHasChildren = value;
            }
        }

        #region Implementations

        /// <summary>
        /// Forwards both ways to the base class without change, so the value follows whatever
        /// base.Id does; TaxonomyId goes through this override too.
        /// </summary>
        public override long Id
        {
            get
            {
                return base.Id;
            }
            set
            {
                base.Id = value;
            }
        }

        /// <summary>
        /// Serializes under TaxonomyIdPath rather than IdPath, the same name as the obsolete alias
        /// that shares the field.
        /// </summary>
        [System.Xml.Serialization.XmlElement("TaxonomyIdPath")]
        public string IdPath
        {
            get
            {
                return m_strTaxonomyIdPath;
            }
            set
            {
                m_strTaxonomyIdPath = value;
            }
        }

        /// <summary>
        /// Serializes as TaxonomyName; because the field has no initializer, Name can be null, and
        /// Validate accepts that.
        /// </summary>
        [System.Xml.Serialization.XmlElement("TaxonomyName")]
        public string Name
        {
            get
            {
                return m_strTaxonomyName;
            }
            set
            {
                m_strTaxonomyName = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyImage")]
        public string Image
        {
            get
            {
                return m_strTaxonomyImage;
            }
            set
            {
                m_strTaxonomyImage = value;
            }
        }

        /// <summary>
        /// CategoryUrl, Visible and TaxonomyType carry no XmlElement attribute, so they serialize
        /// under their own property names.
        /// </summary>
        public string CategoryUrl
        {
            get
            {
                return m_strCategoryUrl;
            }
            set
            {
                m_strCategoryUrl = value;
            }
        }

        public bool Visible
        {
            get
            {
                return m_bVisible;
            }
            set
            {
                m_bVisible = value;
            }
        }

        public Jallavik.Cms.Common.EkEnumeration.TaxonomyType TaxonomyType
        {
            get
            {
                return m_intTaxonomyType;
            }
            set
            {
                m_intTaxonomyType = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyLanguage")]
        public int LanguageId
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

        [System.Xml.Serialization.XmlElement("TaxonomyLanguageName")]
        public string LanguageName
        {
            get
            {
                return m_strTaxonomyLanguageName;
            }
            set
            {
                m_strTaxonomyLanguageName = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyDescription")]
        public string Description
        {
            get
            {
                return m_strTaxonomyDescription;
            }
            set
            {
                m_strTaxonomyDescription = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyParentId")]
        public long ParentId
        {
            get
            {
                return m_intTaxonomyParentId;
            }
            set
            {
                m_intTaxonomyParentId = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyLevel")]
        public int Level
        {
            get
            {
                return m_intTaxonomyLevel;
            }
            set
            {
                m_intTaxonomyLevel = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyPath")]
        public string Path
        {
            get
            {
                return m_strTaxonomyPath;
            }
            set
            {
                m_strTaxonomyPath = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyCreatedDate")]
        public DateTime CreateDate
        {
            get
            {
                return m_dtTaxonomyDateCreated;
            }
            set
            {
                m_dtTaxonomyDateCreated = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyItemCount")]
        public int ItemCount
        {
            get
            {
                return m_intTaxonomyItemCount;
            }
            set
            {
                m_intTaxonomyItemCount = value;
            }
        }

        [System.Xml.Serialization.XmlElement("TaxonomyHasChildren")]
        public bool HasChildren
        {
            get
            {
                return m_bHasChildren;
            }
            set
            {
                m_bHasChildren = value;
            }
        }

        /// <summary>
        /// The four template members have no obsolete aliases and no XmlElement names; TemplateId
        /// and TemplateName feed the Locale rule in Validate, while TemplateInherited and
        /// TemplateInheritedFrom are only stored here.
        /// </summary>
        public long TemplateId
        {
            get
            {
                return m_intTemplateId;
            }
            set
            {
                m_intTemplateId = value;
            }
        }

        public string TemplateName
        {
            get
            {
                return m_strTaxonomyTemplate;
            }
            set
            {
                m_strTaxonomyTemplate = value;
            }
        }

        public bool TemplateInherited
        {
            get
            {
                return m_bTemplateInherited;
            }
            set
            {
                m_bTemplateInherited = value;
            }
        }

        public long TemplateInheritedFrom
        {
            get
            {
                return m_intTemplateInheritedFrom;
            }
            set
            {
                m_intTemplateInheritedFrom = value;
            }
        }

        #endregion

        #endregion

        #region Validate Rules

        /// <summary>
        /// Checks add to one ValidationResults without stopping early, so several failures can come
        /// back together. For example, a Locale node named "a&lt;b" with TemplateId 7 yields two
        /// results, while a node that breaks no rule yields an empty set.
        /// </summary>
        public override ValidationResults Validate()
        {
            ValidationResults results = new ValidationResults();

            // Angle brackets are rejected in names. A null name has no characters to check.
            if (Name != null && Name.IndexOfAny(new char[] { '<', '>' }) > -1)
            {
                // The result carries only the message text from GetMessage; the other arguments
                // are null, so no target, key, tag or validator is attached.
                results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(GetMessage("lbl invalid chars in name"), null, null, null, null));
            }
            // Locale nodes may not carry a template or an image, and any one of the three tests
            // below is enough to fail.
            if (TaxonomyType == EkEnumeration.TaxonomyType.Locale)
            {
                // The tests are joined by OR, so TemplateName "" and Image "" with TemplateId 3
                // still adds the result. A null TemplateName or Image counts as empty here.
                if (!string.IsNullOrEmpty(TemplateName) || TemplateId != 0 || !string.IsNullOrEmpty(Image))
                {
                    results.AddResult(new Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(GetMessage("locale Taxonomy does not allwow template or image"), null, null, null, null));
                }
            }
            // Callers learn of success from an empty result set; nothing here throws on a broken
            // rule.
            return results;
        }
        #endregion
    }
}
