using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    /// <summary>
    /// This class defines the base meta type object properties. 
    /// This object is inheritted by ContentMetaTypeData and DMSMetaTypeData objects.
    /// </summary>
    [Serializable]
    public class MetaTypeBaseData
    {
        /// <summary>
        /// Fields are protected, so subclasses can change them directly without going through the
        /// property setters.
        /// </summary>
        protected long m_intTypeId;
        protected string m_strText = "";
        protected string m_strTypeName = "";
        protected string m_strTitle = "";
        protected string m_strDefault = "";
        protected bool m_bRequired;
        protected string m_strTagType = "";
        protected bool m_bEditable;
        /// <summary>
        /// Defaults to ";" when several values share one textbox.
        /// </summary>
        protected string m_strSeparator = ";";
        protected bool m_bCaseSensitive;
        protected bool m_bRemoveDuplicate;
        protected bool m_bAllowSearch;
        protected bool m_bMetaDisplay;
        /// <summary>
        /// Language is a long here, while other classes use an int for language.
        /// </summary>
        protected long m_intLanguage;
        protected string m_strSelectableText = "";
        protected bool m_bSelectableOnly;
        protected bool m_bAllowMulti;
        protected bool m_bMetaDisplayEE;
        /// <summary>
        /// Has no public setter; only subclasses can change it.
        /// </summary>
        protected EkEnumeration.MetaDataType m_intMetaType;

        #region Properties

        /// <summary>
        /// Gets or sets the metadata definition id.
        /// </summary>
        public long Id
        {
            get
            {
                return(m_intTypeId);
            }
            set
            {
                m_intTypeId = value;
            }
        }
        /// <summary>
        /// Gets or sets the metadata defnition name.
        /// </summary>
        public string TypeName
        {
            get
            {
                return(m_strTypeName);
            }
            set
            {
                m_strTypeName = value;
            }
        }
        /// <summary>
        /// Gets or sets the title for the metadata definition.
        /// </summary>
        public string Title
        {
            get
            {
                return(m_strTitle);
            }
            set
            {
                m_strTitle = value;
            }
        }
        /// <summary>
        /// Gets or sets the default value for the meta type definition.
        /// </summary>
        public string DefaultText
        {
            get
            {
                return(m_strDefault);
            }
            set
            {
                m_strDefault = value;
            }
        }
        /// <summary>
        /// Gets or sets boolean indicating whether the text must be included 
        /// when providing metadata for an asset.
        /// </summary>
        public bool Required
        {
            get
            {
                return(m_bRequired);
            }
            set
            {
                m_bRequired = value;
            }
        }
        /// <summary>
        /// Gets or sets the HTML tag used for the metadata on the edit asset form
        /// for this defined metadata element.
        /// </summary>
        public string TagType
        {
            get
            {
                return(m_strTagType);
            }
            set
            {
                m_strTagType = value;
            }
        }
        /// <summary>
        /// Gets or sets a boolean indicated whether the metadata definition 
        /// can have its values changed.
        /// </summary>
        public bool Editable
        {
            get
            {
                return(m_bEditable);
            }
            set
            {
                m_bEditable = value;
            }
        }
        /// <summary>
        /// Gets or sets the separator used between metadata when 
        /// a collections of metadata is used in one textbox.
        /// </summary>
        public string Separator
        {
            get
            {
                return(m_strSeparator);
            }
            set
            {
                m_strSeparator = value;
            }
        }
        /// <summary>
        /// Gets or sets a boolean indicating whether the 
        /// searching is case sensitive.
        /// </summary>
        public bool CaseSensitive
        {
            get
            {
                return(m_bCaseSensitive);
            }
            set
            {
                m_bCaseSensitive = value;
            }
        }
        /// <summary>
        /// Gets or sets a boolean which is true if an 
        /// exact duplicate will be removed when entered.
        /// </summary>
        public bool RemoveDuplicate
        {
            get
            {
                return(m_bRemoveDuplicate);
            }
            set
            {
                m_bRemoveDuplicate = value;
            }
        }
        /// <summary>
        /// Gets or sets a boolean which is true if clients 
        /// can search using this metadata.
        /// </summary>
        public bool SearchAllowed
        {
            get
            {
                return(m_bAllowSearch);
            }
            set
            {
                m_bAllowSearch = value;
            }
        }       
        /// <summary>
        /// Gets or sets if the metadata is to be displayed on the default
        /// content page.
        /// </summary>
        public bool MetaDisplay
        {
            get
            {
                return(m_bMetaDisplay);
            }
            set
            {
                m_bMetaDisplay = value;
            }
        }
        /// <summary>
        /// Gets or sets the language.
        /// </summary>
        public long Language
        {
            get
            {
                return(m_intLanguage);
            }
            set
            {
                m_intLanguage = value;
            }
        }
        /// <summary>
        /// Gets or sets the predefined popup menu when the 
        /// Combobox or JSPopup is selected.
        /// </summary>
        public string SelectableText
        {
            get
            {
                return(m_strSelectableText);
            }
            set
            {
                m_strSelectableText = value;
            }
        }
        /// <summary>
        /// Gets or sets if the metadata allows multiple values.
        /// </summary>
        public bool AllowMulti
        {
            get
            {
                return (m_bAllowMulti);
            }
            set
            {
                m_bAllowMulti = value;
            }
        }
        /// <summary>
        /// Gets if the metadata allow only the provided values
        /// and ignores any value a user tries to provide.
        /// </summary>
        public bool IsSelectableOnly
        {
            get
            {
                return (m_bSelectableOnly);
            }
            set
            {
                m_bSelectableOnly = value;
            }
        }
        /// <summary>
        /// Gets or sets if the metadata is to be displayed on the default
        /// content page in the Experience Editor
        /// </summary>        
        public bool MetaDisplayEE
        {
            get
            {
                return (m_bMetaDisplayEE);
            }
            set
            {
                m_bMetaDisplayEE = value;
            }
        }
        /// <summary>
        /// Gets the type of this object, which is always Basic metadata.
        /// </summary>
        public int Type
        {
            get
            {
                // GetHashCode on an enum returns its underlying int value. With the default zero
                // value this gives 0.
                return (m_intMetaType.GetHashCode());
            }
        }
    #endregion
	}
}
