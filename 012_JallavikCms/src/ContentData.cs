using System;
using System.ComponentModel;
using System.Xml;
using System.Xml.Serialization;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms
{
    /// <summary>
    /// Holds content data properties and related logic.
    /// </summary>
    [Serializable]
    public class ContentData : ContentBaseData
	{
		private string m_strEditorFirstName="";
		private string m_strEditorLastName="";
		private string m_strComment="";
		private string m_strLastEditDate="";
		private string m_strDisplayLastEditDate="";
		private DateTime m_dtDateCreated;
		private long m_intUserId;
		private long m_intFolderId;
		/// <summary>
		/// Permissions count as inherited by default, with a source folder of zero. IsInherited and
		/// IsPermissionsInherited share this field, as do InheritedFrom and
		/// PermissionInheritedFrom.
		/// </summary>
		private bool m_bInherited=true;
		private long m_intInheritedFrom=0;
		private string m_strStatus="";
		private string m_strGoLive="";
		/// <summary>
		/// Nullable, so null means no go-live date; this is separate from the string m_strGoLive
		/// and nothing keeps the two in sync.
		/// </summary>
		private DateTime? m_dtGoliveDate = null;
		private string m_strDisplayGoLive="";
		private DateTime m_dtExpireDate;
        private DateTime m_dtStartDate;
		private long m_intManualAliasId;
		private int m_intApprovalMethod=0;
		private bool m_bPublished;
        /// <summary>
        /// Null means the value is not set; IsSearchableAsBool reads null as true.
        /// </summary>
        private bool? m_bSearchable = null;
        private bool m_bXmlInherited = false;
        private long m_intXmlInheritedFrom = 0;
        private ContentMetaData[] m_objMetaData;
		private XmlConfigData m_objXmlConfiguration;
        private object m_objLegacyData;
        private string m_dtenddate;
		private string m_strDisplayEndDate = "";
		private int m_intEndDateAction=0;
		private string m_strEndDateAction = "";
		private string m_strText = "";
        private string m_strManualAlias = "";
		private string m_strUserName="";
		private string m_strStyleSheet="";
		private string m_strLangDesc="";
		private string m_strDisplayDate="";
		private string m_strDisplayStartDate="";
		private bool m_bMetaComplete;
		private string m_strApprover="";
		private string m_strEditorUserNames="";
		private string m_sFolderName = "";
        private PermissionData m_permissiondata;
        private string m_sMediaXml = "";
        private int m_iUpdates = 0;
        private long m_intHistoryId = 0;
        private string m_strHyperLink = "";
        private string m_strPath;
        private TemplateData m_objTemplateConfiguration;

        private long m_intFlagDefId;
        /// <summary>
        /// MinValue here marks the value as not computed yet; DateModified then parses it lazily
        /// from m_strLastEditDate.
        /// </summary>
        private DateTime m_DateModified = DateTime.MinValue;

        [Obsolete("This property was deprecated in 8.5.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        /// <summary>
        /// Get or set the current user's permissions
        /// </summary>
        public PermissionData Permissions
        {
            get { return m_permissiondata; }
            set { m_permissiondata = value; }
        }
        /// <summary>
        /// Get or set the firstname of the editor
        /// </summary>
        public string EditorFirstName
		{
			get
			{
				return m_strEditorFirstName;
			}
			set
			{
				m_strEditorFirstName=value;
			}
		}
        /// <summary>
        /// Get or set the lastname of the editor
        /// </summary>
		public string EditorLastName
		{
			get
			{
				return m_strEditorLastName;
			}
			set
			{
				m_strEditorLastName=value;
			}
		}
        /// <summary>
        /// Get or set the comment for the versioning system
        /// </summary>
		public string Comment
		{
            get
            {
                return m_strComment;
            }
			set
			{
				m_strComment=value;
			}
		}

        /// <summary>
        /// Gets and sets the data in a DateTime format.
        /// </summary>
        public DateTime DateModified
        {
            get
            {
                // On first read this parses the legacy LastEditDate string. If parsing fails,
                // TryParse leaves MinValue, so it retries on every read.
                if (DateTime.MinValue == m_DateModified)
                {
                    DateTime.TryParse(m_strLastEditDate, out m_DateModified);
                }

                return m_DateModified;
            }
            set
            {
                // Setting DateModified directly does not update the LastEditDate string.
                m_DateModified = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("This property was deprecated in version 8.5. Please use DateModified instead.")]
        /// <summary>
        /// Get or set the last edit date of the content block
        /// </summary>
        public string LastEditDate
        {
            get
            {
                return m_strLastEditDate;
            }
            set
            {
                m_strLastEditDate = value;
                // Clearing the cached DateTime makes the next DateModified read parse the new
                // string. Without this, a stale date would be returned.
                m_DateModified = DateTime.MinValue;
            }
        }
        /// <summary>
        /// Get or set the date that the last edit was approved
        /// </summary>
        public string DisplayLastEditDate
		{
			get
			{
				return m_strDisplayLastEditDate;
			}
			set
			{
				m_strDisplayLastEditDate=value;
			}
		}
        /// <summary>
        /// Get or set the date that the content was created
        /// </summary>
        public DateTime DateCreated
		{
			get
			{
				return m_dtDateCreated;
			}
			set
			{
				m_dtDateCreated=value;
			}
		}
        /// <summary>
        /// Get or set the display date
        /// </summary>
        public string DisplayDateCreated
        {
            get
            {
                return m_strDisplayDate;
            }
            set
            {
                m_strDisplayDate = value;
            }
        }
        /// <summary>
        /// Get or set the user id of the user who made the last edit
        /// </summary>
        public long UserId
		{
			get
			{
				return m_intUserId;
			}
			set
			{
				m_intUserId=value;
			}
		}
        [Obsolete("This property is no longer valid.  To retrieve the user name, call EkUser GetActiveUserbyID with the correct User ID")]
        public string UserName
        {
            get
            {
                return m_strUserName;
            }
            set
            {
                m_strUserName = value;
            }
        }
        /// <summary>
        /// Get or set the ID of the active folder
        /// </summary>
        public long FolderId
		{
			get
			{
				return m_intFolderId;
			}
			set
			{
				m_intFolderId=value;
			}
		}

        [Obsolete("This property was deprecated in 8.5. Use IsPermissionsInherited.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        /// <summary>
        /// True if the active content block inherited permissions from parent folder
        /// </summary>
        public bool IsInherited
        {
            get
            {
                // Shares m_bInherited with IsPermissionsInherited; writing either one changes
                // both.
                return m_bInherited;
            }
            set
            {
                m_bInherited = value;
            }
        }
        /// <summary>
        /// True if the active content block inherited permissions from parent folder
        /// </summary>
        public bool IsPermissionsInherited
        {
            get
            {
                // Same backing field as IsInherited.
                return m_bInherited;
            }
            set
            {
                m_bInherited = value;
            }
        }

        /// <summary>
        /// Get or set the source folder id if the content inherited permissions from parent folder
        /// </summary>
        [Obsolete("This property was deprecated in 8.5. Use PermissionsInheritedFrom.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public long InheritedFrom
		{
			get
			{
				// Same backing field as PermissionInheritedFrom.
				return m_intInheritedFrom;
			}
			set
			{
				m_intInheritedFrom=value;
			}
		}

        /// <summary>
        /// Get or set the source folder id if the content inherited permissions from parent folder
        /// </summary>
        public long PermissionInheritedFrom
        {
            get
            {
                return m_intInheritedFrom;
            }
            set
            {
                m_intInheritedFrom = value;
            }
        }

        /// <summary>
        /// Get or set the content block's status
        /// </summary>
        public string Status
		{
			get
			{
				return m_strStatus;
			}
			set
			{
				m_strStatus=value;
			}
		}
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("This property was deprecated in version 8.5. Please use GoLiveDate instead.")]
        /// <summary>
        /// Get or set the goLive date of the active content block. This should be delegated to take into account the end user's timezone.
        /// </summary>
        public string GoLive
		{
			get
			{
				return m_strGoLive;
			}
			set
			{
				m_strGoLive=value;
			}
		}

        /// <summary>
        /// Get or set the goLive date of the active content block.
        /// </summary>
        public DateTime? GoLiveDate
        {
            get { return m_dtGoliveDate; }
            set { m_dtGoliveDate = value; }
        }

        /// <summary>
        /// Get or set the display time. This should be delegated to take into account the end user's timezone.
        /// </summary>
        public string DisplayGoLive
		{
			get
			{
				return m_strDisplayGoLive;
			}
			set
			{
				m_strDisplayGoLive=value;
			}
		}
        [Obsolete("This property was deprecated in version 8.5. Please use Quicklink instead.")]
        /// <summary>
        /// Gets or sets the identification for the manual alias.
        /// </summary>
        public long ManualAliasId
        {
            get
            {
                return m_intManualAliasId;
            }
            set
            {
                m_intManualAliasId = value;
            }
        }

        [Obsolete("This property was deprecated in version 8.5. Please use Quicklink instead.")]
        /// <summary>
        /// Gets or sets the manual alias value.
        /// </summary>
        public string ManualAlias
        {
            get
            {
                return m_strManualAlias;
            }
            set
            {
                m_strManualAlias = value;
            }
        }

        /// <summary>
        /// Get or set the approval method
        /// </summary>
        public int ApprovalMethod
		{
			get
			{
				return m_intApprovalMethod;
			}
			set
			{
				m_intApprovalMethod=value;
			}
		}
        /// <summary>
        /// True if content block has been published
        /// </summary>
        public bool IsPublished
		{
			get
			{
				return m_bPublished;
			}
			set
			{
				m_bPublished=value;
			}
		}

        /// <summary>
        /// Hidden from XML, because a nullable bool cannot be written as a plain element;
        /// IsSearchableAsBool carries the value instead.
        /// </summary>
        [XmlIgnore]
        /// <summary>
        /// True if the folder is searchable
        /// </summary>
        public bool? IsSearchable 
        {
            get { return m_bSearchable; }
            set { m_bSearchable = value; }
        }

        [XmlElement("IsSearchable")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsSearchableAsBool
        {
            // Unset (null) is read as true, so the XML always shows true unless the value was
            // explicitly set to false. Reading it back then turns null into a concrete value.
            get { return IsSearchable.HasValue ? IsSearchable.Value : true; }
            set { IsSearchable = value; }
        }

        [Obsolete("This property was deprecated in version 8.5")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        /// <summary>
        /// True, the taxonomy items of of content inherited from parent folder
        /// </summary>
        public bool IsXmlInherited
        {
            get
            {
                return m_bXmlInherited;
            }
            set
            {
                m_bXmlInherited = value;
            }
        }

        /// <summary>
        /// Get or set the source folder id if the content is inheriting form parent folder
        /// </summary>
        public long XmlInheritedFrom
        {
            get
            {
                return m_intXmlInheritedFrom;
            }
            set
            {
                m_intXmlInheritedFrom = value;
            }
        }
        /// <summary>
        /// Get or set the metadata for the content
        /// </summary>
        public ContentMetaData[] MetaData
		{
			get
			{
				return m_objMetaData;
			}
			set
			{
				m_objMetaData=value;
			}
		}

        [Obsolete("This property is deprecated.")]
        /// <summary>
        /// Places the legacy content in this property.
        /// </summary>
        public object LegacyData
        {
            get
            {
                return m_objLegacyData;
            }
            set
            {
                m_objLegacyData = value;
            }
        }
        /// <summary>
        /// Get or set the display for the end date
        /// </summary>
        public string DisplayEndDate
		{
			get
			{
				return m_strDisplayEndDate;
			}
			set
			{
				m_strDisplayEndDate=value;
			}
		}

        [Obsolete("This property was deprecated in version 8.5. Please use ExpireDate instead.")]
        /// <summary>
        /// Get or set the end date. This should delegate to the caller's timezone.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string EndDate
        {
            get
            {
                return m_dtenddate;
            }
            set
            {
                m_dtenddate = value;
            }
        }
          /// <summary>
        /// Get or set the expiration date. 
        /// </summary>
        public DateTime ExpireDate
        {
            get
            {
                return m_dtExpireDate;
            }
            set
            {
                m_dtExpireDate = value;
            }
        }

        [Obsolete("Deprecated in release 8.5  Use EndDateActionType.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
		/// <summary>
		/// Get or set the action to perform when the end date is reached
		/// </summary>
		public int EndDateAction
		{
			get
			{
				return m_intEndDateAction;
			}
			set
			{
				m_intEndDateAction=value;
			}
		}
        /// <summary>
        /// Gets or sets the action to take when the end date occurs
        /// </summary>
        public Jallavik.Cms.Common.EkEnumeration.CMSEndDateAction EndDateActionType
        {
            get
            {
                // A plain cast: any int stored through EndDateAction comes back here even if it
                // names no enum member.
                return (Common.EkEnumeration.CMSEndDateAction)m_intEndDateAction;
            }
            set
            {
                // Stores the enum's int value in the field the obsolete EndDateAction also uses,
                // so both views always agree.
                m_intEndDateAction = (int)value;
            }
        }
        /// <summary>
        /// Get or set the Xml taxonomy data
        /// </summary>
        public XmlConfigData XmlConfiguration
		{
			get
			{
				return m_objXmlConfiguration;
			}
			set
			{
				m_objXmlConfiguration=value;
			}
		}

        [Obsolete("This property was deprecated in 8.5.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        /// <summary>
        /// True, the meta-data is complete
        /// </summary>
        public bool IsMetaComplete
        {
            get
            {
                return m_bMetaComplete;
            }
            set
            {
                m_bMetaComplete = value;
            }
        }


		/// <summary>
		/// Get or set the stylesheet for the content block
		/// </summary>
		public string StyleSheet
		{
			get
			{
				return m_strStyleSheet;
			}
			set
			{
				m_strStyleSheet=value;
			}
		}
		public string LanguageDescription
		{
			get
			{
				return m_strLangDesc;
			}
			set
			{
				m_strLangDesc=value;
			}
		}

        /// <summary>
        /// Delimited list of approvers used during editing. 
        /// </summary>
        public string Approver
        {
            get
            {
                return this.m_strApprover;
            }
            set
            {
                this.m_strApprover = value;
            }
        }
        public string Text
        {
            get
            {
                return m_strText;
            }
            set
            {
                m_strText = value;
            }
        }

        public string Path
        {
            // No initial value, so Path is null until set, unlike most strings here.
            get { return this.m_strPath; }
            set { this.m_strPath = value; }
        }

        public string ContentPath { get; set; }

        public int ContType
		{
			get
			{
                // Alias of the inherited Type property; it has no storage of its own.
                return this.Type;
			}
			set
			{
                this.Type = value;
			}
		}
		public int Updates
		{
			get
			{
				return m_iUpdates;
			}
			set
			{
				m_iUpdates=value;
			}
		}
        [Obsolete("This property is no longer valid.  To retrieve the user name, call EkUser GetActiveUserbyID with the correct User ID")]
        public string EditorUserNames
        {
            get
            {
                return m_strEditorUserNames;
            }
            set
            {
                m_strEditorUserNames = value;
            }
        }
        public string FolderName
        {
            get { return m_sFolderName; }
            set { m_sFolderName = value; }
        }
        public string MediaText
        {
            get { return m_sMediaXml; }
            set { m_sMediaXml = value; }
        }
        public long HistoryId
        {
            get { return m_intHistoryId; }
            set { m_intHistoryId = value; }
        }

        public string HyperLink
        {
            get { return m_strHyperLink; }
            set { m_strHyperLink = value; }
        }

        public TemplateData TemplateConfiguration
        {
            get { return m_objTemplateConfiguration; }
            set { m_objTemplateConfiguration = value; }
        }

        public long FlagDefId
        {
            get { return m_intFlagDefId; }
            set { m_intFlagDefId = value; }
        }

        public override Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults Validate()
        {
            // Runs only the base class validation; this type adds no rules of its own.
            return base.Validate();
        }
	}
}
