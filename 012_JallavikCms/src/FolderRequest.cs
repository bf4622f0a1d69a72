/*
 * Holds the settings of one folder as a serializable set of fields, each exposed through a get/set
 * property with no checks or side effects. Values go in through the setters and come out through
 * the getters, and nothing ties one property to another, so pairs such as an inherited flag and
 * its source id must be kept consistent by the caller. The constructor does nothing, so a new
 * instance carries only the field initializer defaults below.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
	/// <summary>
	/// Summary description for FolderRequest.
	/// </summary>
	[Serializable()]
	public class FolderRequest
	{
		/// <summary>
		/// Defaults to 0, so a request built without setting FolderId or ParentId carries 0 for
		/// both.
		/// </summary>
		private long m_intFolderId = 0;
		private String m_strFolderName = "";
		private String m_strFolderDescription = "";
		private long m_intParentId = 0;
		private String m_strTemplateFileName = "";
		private String m_strStyleSheet = "";
		/// <summary>
		/// Starts true, as do XmlInherited and IsContentSearchableInherited, while
		/// TaxonomyInherited starts false; a request built from scratch gets these mixed defaults
		/// unless each flag is set.
		/// </summary>
		private Boolean m_bSiteMapPathInherited = true;
		/// <summary>
		/// Left null until set, so readers of SiteMapPath must handle null as well as an empty
		/// array.
		/// </summary>
		private SitemapPath[] m_strSiteMapPath = null;
		/// <summary>
		/// ImageDirectory and FileDirectory default to null, whereas most other string fields here
		/// start as an empty string.
		/// </summary>
		private String m_strImageDirectory = null;
		private String m_strFileDirectory = null;
        private String m_strDomainStaging = "";
        private String m_strDomainProduction = "";
		private Boolean m_bIsDomainFolder = false;
		private Boolean m_bXmlInherited = true;
		private bool m_bEnableReplication = false;
		private string m_strPublishActive = "";
		private string m_strXMlConfiguration = "";
		private bool break_inherit_button = false;
		/// <summary>
		/// No initializer, so FolderCfldAssignments and ContentSubAssignments read as null on a new
		/// instance.
		/// </summary>
		private string folder_cfld_assignments;
		/// <summary>
		/// Null until set; the getter hands back the same object, so edits made through it change
		/// this request.
		/// </summary>
		private SubscriptionPropertiesData m_objSubscriptionProperty;
		private bool m_bSuppressNotification;
		/// <summary>
		/// Held as an Int32 rather than a bool and left at 0 by default; MetaInherited stores
		/// whatever integer the caller passes.
		/// </summary>
		private Int32 m_inheritMetadata;
		/// <summary>
		/// MetaInheritedFrom, TaxonomyInheritedFrom and FlagInheritedFrom start at -1, while
		/// AliasInheritedFrom, IsContentSearchableInheritedFrom and DisplaySettingsInheritedFrom
		/// start at 0, so no single value marks an unset source across all of them.
		/// </summary>
		private long m_inheritMetadataFrom = -1;
		private bool m_bTaxonomyInherited = false;
		private long m_strTaxonomyInheritedFrom = -1;
		private string m_strTaxonomyId = "";
		private bool m_bCatSelectionRequired = false;
		private Int32 m_ifoldertype;
		private string m_strContentSubAssignments;
		private bool m_bFlagInherited;
		private long m_intFlagInheritedFrom = -1;
		private string m_strFlagIdList = "";
		private long m_strAliasInheritedFrom = 0; 
		private bool m_bAliasRequired = false;
		private bool m_bAliasingInherited;
		private bool m_byPassMetadataUpateforFolder = false;
		private long m_bIscontentSearchableInheritedFrom = 0;
		private bool m_bIscontentSearchableInherited = true;
		private bool m_bIscontentSearchable;
		private Int32 m_bDisplaySettings;
		private bool m_bIsDisplaySettingInherited;
		private long m_bDisplaySettingsFrom = 0; 
		
		#region Constructors
		public FolderRequest()
		{
		}
		#endregion

		#region Accessors
		public long FolderId
		{
			get
			{
				return m_intFolderId;
			}
			set
			{
				m_intFolderId = value;
			}
		}

		public String FolderName
		{
			get
			{
				return m_strFolderName;
			}
			set
			{
				m_strFolderName = value;
			}
		}

		public String FolderDescription
		{
			get
			{
				return m_strFolderDescription;
			}
			set
			{
				m_strFolderDescription = value;
			}
		}

		public long ParentId
		{
			get
			{
				return m_intParentId;
			}
			set
			{
				m_intParentId = value;
			}
		}

		public String TemplateFileName
		{
			get
			{
				return m_strTemplateFileName;
			}
			set
			{
				m_strTemplateFileName = value;
			}
		}

		public String StyleSheet
		{
			get
			{
				return m_strStyleSheet;
			}
			set
			{
				m_strStyleSheet = value;
			}
		}

		public Boolean SiteMapPathInherit
		{
			get
			{
				return m_bSiteMapPathInherited;
			}
			set
			{
				m_bSiteMapPathInherited = value;
			}
		}
		/// <summary>
		/// Returns and stores the array reference itself, so changing an element through the getter
		/// changes this request's path too.
		/// </summary>
		public SitemapPath[] SiteMapPath
		{
			get
			{
				return m_strSiteMapPath;
			}
			set
			{
				m_strSiteMapPath = value;
			}
		}

		public String ImageDirectory
		{
			get
			{
				return m_strImageDirectory;
			}
			set
			{
				m_strImageDirectory = value;
			}
		}
		public String FileDirectory
		{
			get
			{
				return m_strFileDirectory;
			}
			set
			{
				m_strFileDirectory = value;
			}
		}

		public String DomainStaging
		{
			get
			{
				return m_strDomainStaging;
			}
			set
			{
				m_strDomainStaging = value;
			}
		}

		public String DomainProduction
		{
			get
			{
				return m_strDomainProduction;
			}
			set
			{
				m_strDomainProduction = value;
			}
		}

		/// <summary>
		/// Any Int32 is accepted; the value is not checked against a set of folder types here.
		/// </summary>
		public Int32 FolderType
		{
			get
			{
				return m_ifoldertype;
			}
			set
			{
				m_ifoldertype = value;
			}
		}

		public Boolean IsDomainFolder
		{
			get
			{
				return m_bIsDomainFolder;
			}
			set
			{
				m_bIsDomainFolder = value;
			}
		}


		public Boolean XmlInherited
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
		public Boolean EnableReplication
		{
			get
			{
				return m_bEnableReplication;
			}
			set
			{
				m_bEnableReplication = value;
			}
		}
		public string PublishActive
		{
			get
			{
				return m_strPublishActive;
			}
			set
			{
				m_strPublishActive = value;
			}
		}
		public string XmlConfiguration
		{
			get
			{
				return m_strXMlConfiguration;
			}
			set
			{
				m_strXMlConfiguration = value;
			}
		}
		public bool BreakInheritButton
		{
			get
			{
				return (break_inherit_button);
			}
			set
			{
				break_inherit_button = value;
			}
		}
		public string FolderCfldAssignments
		{
			get
			{
				return folder_cfld_assignments;
			}
			set
			{
				folder_cfld_assignments = value;
			}
		}
		public SubscriptionPropertiesData SubscriptionProperties
		{
			get
			{
				return m_objSubscriptionProperty;
			}
			set
			{
				m_objSubscriptionProperty = value;
			}
		}
		public bool suppressNotification
		{
			get
			{
				return m_bSuppressNotification;
			}
			set
			{
				m_bSuppressNotification = value;
			}
		}
		public string ContentSubAssignments
		{
			get
			{
				return m_strContentSubAssignments;
			}
			set
			{
				m_strContentSubAssignments = value;
			}
		}

		public Int32 MetaInherited
		{
			get
			{
				return m_inheritMetadata;
			}
			set
			{
				m_inheritMetadata = value;
			}
		}

		public long MetaInheritedFrom
		{
			get
			{
				return m_inheritMetadataFrom;
			}
			set
			{
				m_inheritMetadataFrom = value;
			}
		}

		public bool TaxonomyInherited
		{
			get
			{
				return m_bTaxonomyInherited;
			}
			set
			{
				m_bTaxonomyInherited = value;
			}
		}
		
		public long TaxonomyInheritedFrom
		{
			get
			{
				return m_strTaxonomyInheritedFrom;
			}
			set
			{
				m_strTaxonomyInheritedFrom = value;
			}
		}

		public bool FlagInherited
		{
			get
			{
				return m_bFlagInherited;
			}
			set
			{
				m_bFlagInherited = value;
			}
		}

		public long FlagInheritedFrom
		{
			get
			{
				return m_intFlagInheritedFrom;
			}
			set
			{
				m_intFlagInheritedFrom = value;
			}
		}

		public Boolean CategoryRequired
		{
			get
			{
				return m_bCatSelectionRequired;
			}
			set
			{
				m_bCatSelectionRequired = value;
			}
		}

		/// <summary>
		/// Both TaxonomyIdList and FlagDefIdList hold a single string that this class never splits
		/// or parses, so its format is whatever the caller writes.
		/// </summary>
		public String TaxonomyIdList
		{
			get
			{
				return m_strTaxonomyId;
			}
			set
			{
				m_strTaxonomyId = value;
			}
		}

		public String FlagDefIdList
		{
			get
			{
				return m_strFlagIdList;
			}
			set
			{
				m_strFlagIdList = value;
			}
		}
		/// <summary>
		/// Defaults to false; like every flag here it is only stored and has no effect inside this
		/// class.
		/// </summary>
		public Boolean ByPassMetadataUpateforFolder
		{
			get
			{
				return m_byPassMetadataUpateforFolder;
			}
			set
			{
				m_byPassMetadataUpateforFolder = value;
			}
		}

		public long AliasInheritedFrom
		{
			get
			{
				return m_strAliasInheritedFrom;
			}
			set
			{
				m_strAliasInheritedFrom = value;
			}
		}

		public Boolean AliasInherited
		{
			get
			{
				return m_bAliasingInherited;
			}
			set
			{
				m_bAliasingInherited = value;
			}
		}

		public Boolean AliasRequired
		{
			get
			{
				return m_bAliasRequired; 
			}
			set
			{
				m_bAliasRequired = value;
			}
		}

		public long IsContentSearchableInheritedFrom
		{
			get { return (m_bIscontentSearchableInheritedFrom); }
			set { m_bIscontentSearchableInheritedFrom = value; }
		}

		public bool IsContentSearchableInherited
		{
			get { return (m_bIscontentSearchableInherited); }
			set { m_bIscontentSearchableInherited = value; }
		}
		
		public bool IscontentSearchable
		{
			get { return (m_bIscontentSearchable); }
			set { m_bIscontentSearchable = value; }
		}

		/// <summary>
		/// An Int32 stored as given and defaulting to 0, kept separate from the inherited flag and
		/// source id below.
		/// </summary>
		public Int32 DisplaySettings
		{
			get
			{
				return m_bDisplaySettings;
			}
			set
			{
				m_bDisplaySettings = value;
			}
		}

		public long DisplaySettingsInheritedFrom
		{
			get
			{
				return m_bDisplaySettingsFrom;
			}
			set
			{
				m_bDisplaySettingsFrom = value;
			}
		}
		public bool IsDisplaySettingsInherited
		{
			get { return (m_bIsDisplaySettingInherited); }
			set { m_bIsDisplaySettingInherited = value; }
		}
		
		#endregion
	}
}
