using System;
using Jallavik.Cms.Common;
using System.Text.RegularExpressions;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System.Text.RegularExpressions;

namespace Jallavik.Cms
{
    /// <summary>
    /// Represents details of a content folder.
    /// </summary>
    [Serializable]
    public class FolderData : CmsData<FolderData>
    {
        #region Members

        /// <summary>
        /// String fields start as "" rather than null, so Name and the path properties are non-null
        /// until a caller assigns null. Array fields start as null. With [Serializable], binary
        /// serialization records these private field names, so renaming a field changes the
        /// serialized form.
        /// </summary>
        private string m_strName = "";
        private string m_strNameWithPath = "";
        private string m_strDescription = "";
        private long m_intParentId;
        private string m_strStyleSheet = "";
        /// <summary>
        /// Permission inheritance defaults to true. The Validate rules pair this flag with
        /// ApprovalMethod and PrivateContent.
        /// </summary>
        private bool m_bInherited = true;
        private string m_strTemplateFileName = "";
        private bool m_bTemplateInherited = true;
        private long m_intInheritedFrom;
        private bool m_bPrivateContent;
        private int m_intApprovalMethod;
        private bool m_bXmlInherited;
        private long m_intXmlInheritedFrom;
        private XmlConfigData[] m_objXmlConfiguration;
        private bool m_bStyleSheetInherited;
        private FolderData[] m_childFolders;
        private long m_intMetaInheritedFrom;
        private bool m_bChildren;
        private long m_intTemplateId;
        /// <summary>
        /// Metadata inheritance defaults to true, so MetaInherited reads 1 on a new instance.
        /// </summary>
        private bool m_bIsMetaInherited = true;
        private bool m_bHtmlActive;
        private bool m_bPdfEnabled;
        private bool m_bPdfActive;
        private PermissionData m_permissiondata;
        private int m_updatedContent;
        private int m_totalContent;
        private bool m_bIsDomainFolder;
        private string m_strDomainStaging = "";
        private string m_strDomainProduction = "";
        private int m_ifoldertype;
        /// <summary>
        /// Sitemap inheritance defaults to true, so SitemapInherited reads 1 on a new instance.
        /// </summary>
        private bool m_bSitemapInherited = true;

        private long m_isitemapInheritedFrom;
        private SitemapPath[] m_sitemapPath;
        private int m_iReplicationMethod;
        private bool m_isCommunityFolder;
        private long m_strTaxonomyInheritedFrom;
        private bool m_bTaxonomyInherited = true;
        private bool m_bCatSelectionRequired;
        private long m_strAliasInheritedFrom;
        private bool m_bAliasingInherited = true;
        private bool m_bAliasRequired;
        private TaxonomyBaseData[] m_objTaxonomy;
        private long m_intFlagInheritedFrom;
        private bool m_bFlagInherited = true;
        private FlagDefData[] m_objFlags;
        private ContentMetaData[] m_foldermetadata = null;
        private TemplateData[] m_foldertemplates;
        private long m_bIscontentSearchableInheritedFrom;
        /// <summary>
        /// Searchability is inherited by default, while the searchable flag itself starts false.
        /// </summary>
        private bool m_bIscontentSearchableInherited = true;
        private bool m_bIscontentSearchable;
        private int m_bDisplaySettings;
        private bool m_bIsDisplaySettingInherited;
        private long m_bDisplaySettingsFrom;
        private bool m_bIsHidden;
        private string m_folderIdPath = string.Empty;
        private long m_intTemplateInheritedFrom;

        #endregion Members

        #region Constructor

        /// <summary>
        /// All starting state comes from the field initializers above. The constructor does no work
        /// of its own.
        /// </summary>
        public FolderData()
        {
        }

        #endregion Constructor

        #region Properities

        /// <summary>
        /// Gets/sets a template ID.
        /// </summary>
        public long TemplateId
        {
            get { return m_intTemplateId; }
            set { m_intTemplateId = value; }
        }

        /// <summary>
        /// Gets/sets the folder's parent folder ID.
        /// </summary>
        public long ParentId
        {
            get { return this.m_intParentId; }
            set { this.m_intParentId = value; }
        }

        /// <summary>
        /// Gets/sets the full path up to and including the title.
        /// Used for subfolders when code is: Subfolder&amp;OtherSubfolder
        /// </summary>
        public string NameWithPath
        {
            get { return this.m_strNameWithPath; }
            set { this.m_strNameWithPath = value; }
        }

        /// <summary>
        /// Gets/sets the full path up to and including the title. The value is the FolderID path, 
        /// e.g. "\0\2\5" for the folder "Design" where the folder ID for Design is 5.
        /// </summary>
        public string FolderIdWithPath
        {
            // The value is stored as given and is not checked against ParentId or the name.
            get { return m_folderIdPath; }
            set { m_folderIdPath = value; }
        }

        /// <summary>
        /// Gets/sets the folder name.
        /// Maximum number of characters is 100.
        /// </summary>
        public string Name
        {
            get { return this.m_strName; }
            set { this.m_strName = value; }
        }

        public string Description
        {
            get { return this.m_strDescription; }
            set { this.m_strDescription = value; }
        }

        /// <summary>
        /// Gets/sets whether to use the settings of the parent folder
        /// (true)or those of this folder (false).
        /// </summary>
        [Obsolete("This property is no longer supported.  Use IsPermissionsInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool Inherited
        {
            // This property and IsPermissionsInherited share one field, so writing either one
            // changes both. The default is true.
            get { return this.m_bInherited; }
            set { this.m_bInherited = value; }
        }
        public bool IsPermissionsInherited
        {
            get { return this.m_bInherited; }
            set { this.m_bInherited = value; }
        }


        /// <summary>
        /// Gets/sets whether the folder is hidden.
        /// </summary>
        public bool IsHidden
        {
            get { return this.m_bIsHidden; }
            set { this.m_bIsHidden = value; }
        }

        /// <summary>
        /// The ID of the folder from which settings are inherited 
        /// if not those of this folder.
        /// </summary>
      
        public long InheritedFrom
        {
            get { return this.m_intInheritedFrom; }
            set { this.m_intInheritedFrom = value; }
        }

        /// <summary>
        /// If set to true, the folder is protected.
        /// </summary>
        public bool PrivateContent
        {
            get { return this.m_bPrivateContent; }
            set { this.m_bPrivateContent = value; }
        }


        /// <summary>
        /// o	If set to true, XML assignment is inherited from the parent folder.
        /// </summary>
        [Obsolete("This property is no longer supported.  Use IsXmlInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        
        public bool XmlInherited
        {
            // This property and IsXmlInherited share one field. Unlike most inherited flags here,
            // it defaults to false.
            get { return this.m_bXmlInherited; }
            set { this.m_bXmlInherited = value; }
        }
        public bool IsXmlInherited
        {
            get { return this.m_bXmlInherited; }
            set { this.m_bXmlInherited = value; }
        }
        /// <summary>
        /// If XML is inherited, gets/sets the folder ID from which 
        /// the settings are inherited.
        /// </summary>
        public long XmlInheritedFrom
        {
            get { return this.m_intXmlInheritedFrom; }
            set { this.m_intXmlInheritedFrom = value; }
        }

        /// <summary>
        /// If XML not inherited, gets/sets the XML configuration.
        /// </summary>
        public XmlConfigData[] XmlConfiguration
        {
            get { return this.m_objXmlConfiguration; }
            set { this.m_objXmlConfiguration = value; }
        }
        public string StyleSheet
        {
            get { return this.m_strStyleSheet; }
            set { this.m_strStyleSheet = value; }
        }
        public string TemplateFileName
        {
            get { return this.m_strTemplateFileName; }
            set { this.m_strTemplateFileName = value; }
        }
        [Obsolete("This property is no longer supported.  Use IsStyleSheetInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool StyleSheetInherited
        {
            // This property and IsStyleSheetInherited share one field, which defaults to false.
            get { return this.m_bStyleSheetInherited; }
            set { this.m_bStyleSheetInherited = value; }
        }
        public bool IsStyleSheetInherited
        {
            get { return this.m_bStyleSheetInherited; }
            set { this.m_bStyleSheetInherited = value; }
        }

        [Obsolete("This property is no longer supported.  Use IsTemplateInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool TemplateInherited
        {
            // This property and IsTemplateInherited share one field, and Validate reads it through
            // IsTemplateInherited.
            get { return this.m_bTemplateInherited; }
            set { this.m_bTemplateInherited = value; }
        }
        public bool IsTemplateInherited
        {
            get { return this.m_bTemplateInherited; }
            set { this.m_bTemplateInherited = value; }
        }
        /// <summary>
        /// Gets the folder ID from which the template settings are inherited.
        /// </summary>
        public long TemplateInheritedFrom
        {
            get { return this.m_intTemplateInheritedFrom; }
            set { this.m_intTemplateInheritedFrom = value; }
        }

        /// <summary>
        /// Gets/sets whether the folder is auto chekin/parallel or review/single.
        /// </summary>
        /// <remarks>
        /// 1=review/single folder,
        /// 2=auto check-in/multi or parallel type.
        /// </remarks>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public int ApprovalMethod
        {
            get { return this.m_intApprovalMethod; }
            // Any int is accepted. Validate treats only the value 1 specially.
            set { this.m_intApprovalMethod = value; }
        }
        /// <summary>
        /// Gets/sets whether the folder is auto chekin/parallel or review/single.
        /// </summary>
        public EkEnumeration.FolderApprovalType ApprovalType
        {
            // A cast from int to an enum does not check that the value is defined, so any stored
            // number round-trips through ApprovalType unchanged. This property shares its field
            // with ApprovalMethod.
            get { return (EkEnumeration.FolderApprovalType)(this.m_intApprovalMethod); }
            set { this.m_intApprovalMethod = (int)value; }
        }

        /// <summary>
        /// Gets/sets an array of folderData[FolderData] objects, 
        /// each containing the data for a child folder.
        /// </summary>
        public FolderData[] ChildFolders
        {
            // The array may be null, since nothing here sets it. HasChildren is stored separately
            // and is not computed from this array.
            get { return this.m_childFolders; }
            set { this.m_childFolders = value; }
        }

        /// <summary>
        /// Gets the folder ID from which the metadata settings are inherited.
        /// </summary>
        public long MetaInheritedFrom
        {
            get { return this.m_intMetaInheritedFrom; }
            set { this.m_intMetaInheritedFrom = value; }
        }

        [Obsolete("This property is no longer supported.  Use IsMetaInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public int MetaInherited
        {
            // Convert.ToInt16 on a bool yields 1 or 0. The setter maps any nonzero int to true, so
            // writing 2 and reading it back gives 1.
            get {return Convert.ToInt16(m_bIsMetaInherited); }


            set { m_bIsMetaInherited = Convert.ToBoolean(value);}
                
        }

        public bool IsMetaInherited
        {
            get { return this.m_bIsMetaInherited; }
            set { this.m_bIsMetaInherited = value; }
        }

        /// <summary>
        /// True if the folder has child folders.
        /// </summary>
        public bool HasChildren
        {
            // This flag is stored independently, so it can disagree with the length of
            // ChildFolders.
            get { return this.m_bChildren; }
            set { this.m_bChildren = value; }
        }

        /// <summary>
        /// *REMOVED IN 8.5* True if the PDF queue is enabled in the folder.
        /// </summary>
        [Obsolete("This property is marked obsolete in version 8.5")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool PublishPdfEnabled
        {
            get { return this.m_bPdfEnabled; }
            set { this.m_bPdfEnabled = value; }
        }

        /// <summary>
        /// True if the PDF queue is active in the folder.
        /// </summary>
        public bool PublishPdfActive
        {
            get { return this.m_bPdfActive; }
            set { this.m_bPdfActive = value; }
        }

        /// <summary>
        /// *REMOVED IN 8.5* True if the HTML queue is active in the folder.
        /// </summary>
        [Obsolete("This property is marked obsolete in version 8.5")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool PublishHtmlActive
        {
            get { return this.m_bHtmlActive; }
            set { this.m_bHtmlActive = value; }
        }

        /// <summary>
        /// Gets/sets the user permissions.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public PermissionData Permissions
        {
            get { return this.m_permissiondata; }
            set { this.m_permissiondata = value; }
        }

        /// <summary>
        /// This array starts as null, so callers must handle a null array as well as an empty one.
        /// </summary>
        public ContentMetaData[] FolderMetadata
        {
            get { return this.m_foldermetadata; }
            set { this.m_foldermetadata = value; }
        }
        public TemplateData[] FolderTemplates
        {
            get { return this.m_foldertemplates; }
            set { this.m_foldertemplates = value; }
        }

        /// <summary>
        /// *REMOVED IN 8.5* For internal use only.
        /// </summary>
        [Obsolete("This property is marked obsolete in version 8.5")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public int UpdatedContent
        {
            get { return this.m_updatedContent; }
            set { this.m_updatedContent = value; }
        }

        public int TotalContent
        {
            get { return this.m_totalContent; }
            set { this.m_totalContent = value; }
        }

        /// <summary>
        /// If true, the folder is the parent folder of a domain.
        /// </summary>
        public bool IsDomainFolder
        {
            get { return this.m_bIsDomainFolder; }
            set { this.m_bIsDomainFolder = value; }
        }

        /// <summary>
        /// If this is a domain folder, gets/sets the domain of type
        /// "Staging", e.g. "dev.YourSiteName.com".
        /// </summary>
        public string DomainStaging
        {
            get { return this.m_strDomainStaging; }
            set { this.m_strDomainStaging = value; }
        }

        /// <summary>
        /// If this is adomain folder, gets/sets the domain of  type
        /// "Production", e.g. "YourSiteName.com".
        /// </summary>
        public string DomainProduction
        {
            get { return this.m_strDomainProduction; }
            set { this.m_strDomainProduction = value; }
        }

        /// <summary>
        /// Gets/sets the type of folder. Mapped to EkEnumeration.FolderType.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public int FolderType
        {
            get { return this.m_ifoldertype; }
            set { this.m_ifoldertype = value; }
        }
        public EkEnumeration.FolderType Type
        {
            // Like ApprovalType, this casts without range checking, and it shares its field with
            // FolderType and IsCommunityFolder.
            get { return (EkEnumeration.FolderType)(this.m_ifoldertype); }
            set { this.m_ifoldertype = (int)value; }
        }

        [Obsolete("This property is no longer supported.  Use IsSitemapInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public int SitemapInherited
        {
            // Same int/bool mapping as MetaInherited: any nonzero value written reads back as 1,
            // and 0 reads back as 0.
            get { return Convert.ToInt16(m_bSitemapInherited); }
            set { m_bSitemapInherited = Convert.ToBoolean(value); }

        }
        public bool IsSitemapInherited
        {
            get { return this.m_bSitemapInherited; }
            set { this.m_bSitemapInherited = value; }
        }

        [Obsolete("This property is no longer supported.  Use IsSitemapInherited instead")]
        public long SitemapInheritedFrom
        {
            get { return this.m_isitemapInheritedFrom; }
            set { this.m_isitemapInheritedFrom = value; }
        }
        /// <summary>
        /// Gets/sets the breadcrumb trail of folders above this one. The value is an array of 
        /// SitemapPath objects.
        /// </summary>
        [Obsolete("This property is no longer supported.  Use BreadCrumbPath instead.")]
        public SitemapPath[] SitemapPath
        {
            // This property and BreadCrumbPath read and write the same array, so the two are
            // always the same reference.
            get { return this.m_sitemapPath; }
            set { this.m_sitemapPath = value; }
        }
        /// <summary>
        /// Gets/sets the breadcrumb trail of folders above this one. The value is an array of 
        /// SitemapPath objects.
        /// </summary>
        public SitemapPath[] BreadCrumbPath
        {
            get { return this.m_sitemapPath; }
            set { this.m_sitemapPath = value; }
        }

        [Obsolete("This property is no longer supported.  Use eSync feature")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public int ReplicationMethod
        {
            get { return m_iReplicationMethod; }
            set { m_iReplicationMethod = value; }
        }

        /// <summary>
        /// Gets/sets whether or not this is a community folder.
        /// </summary>
        public bool IsCommunityFolder
        {
            get
            {
                // Community status is not stored on its own. It is derived from the same folder
                // type value that FolderType and Type read and write, so changing either of those
                // changes this result.
                return FolderType == (int)EkEnumeration.FolderType.Community;
            }
            set
            {
                if (value)
                {
                    FolderType = (int)EkEnumeration.FolderType.Community;
                }
                else if (FolderType == (int)EkEnumeration.FolderType.Community)
                {
                    FolderType = default(int);
                }
            }
        }

        /// <summary>
        /// Gets the folder ID from which the Taxonomy settings are inherited.
        /// </summary>
        [Obsolete("This property is no longer supported.  Use IsTaxonomyInherited")]
        public long TaxonomyInheritedFrom
        {
            get { return this.m_strTaxonomyInheritedFrom; }
            set { this.m_strTaxonomyInheritedFrom = value; }
        }
        /// <summary>
        /// If true, taxonomy assignment is inherited from parent.
        /// </summary>
        [Obsolete("This property is no longer supported.  Use IsTaxonomyInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool TaxonomyInherited
        {
            // This property and IsTaxonomyInherited share one field, which defaults to true.
            get { return this.m_bTaxonomyInherited; }
            set { this.m_bTaxonomyInherited = value; }
        }
        public bool IsTaxonomyInherited
        {
            get { return this.m_bTaxonomyInherited; }
            set { this.m_bTaxonomyInherited = value; }
        }

        /// <summary>
        /// Gets the folder ID from which the aliasing settings are inherited.
        /// </summary>
        public long AliasInheritedFrom
        {
            get { return this.m_strAliasInheritedFrom; }
            set { this.m_strAliasInheritedFrom = value; }
        }
        /// <summary>
        /// If true, aliasing settings are inherited from the parent folder.
        /// </summary>
        [Obsolete("This property is no longer supported.  Use IsAliasInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool AliasInherited
        {
            // This property and IsAliasInherited share one field, which defaults to true.
            get { return this.m_bAliasingInherited; }
            set { this.m_bAliasingInherited = value; }
        }

        public bool IsAliasInherited
        {
            get { return this.m_bAliasingInherited; }
            set { this.m_bAliasingInherited = value; }
        }
        /// <summary>
        /// True if aliasing is required.
        /// </summary>
        public bool AliasRequired
        {
            get { return this.m_bAliasRequired; }
            set { this.m_bAliasRequired = value; }
        }

        /// <summary>
        /// Gets the folder ID from which the flag settings are inherited.
        /// </summary>
        public long FlagInheritedFrom
        {
            get { return this.m_intFlagInheritedFrom; }
            set { this.m_intFlagInheritedFrom = value; }
        }

        /// <summary>
        /// True if content flag settings are inherited from the parent folder.
        /// </summary>
        [Obsolete("This property is no longer supported.  Use IsFlagInherited")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool FlagInherited
        {
            // This property and IsFlagInherited share one field, which defaults to true.
            get { return this.m_bFlagInherited; }
            set { this.m_bFlagInherited = value; }
        }
        public bool IsFlagInherited
        {
            get { return this.m_bFlagInherited; }
            set { this.m_bFlagInherited = value; }
        }
        /// <summary>
        /// If true, the users are required to select a category from the taxonomy configured for this folder
        /// before the system will allow content to be saved.
        /// </summary>
        [Obsolete("This property is no longer supported. Use IsCategoryRequired")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public bool CategoryRequired
        {
            // This property and IsCategoryRequired share one field. Setting either one to true
            // makes Validate require a non-empty FolderTaxonomy.
            get { return this.m_bCatSelectionRequired; }
            set { this.m_bCatSelectionRequired = value; }
        }
        public bool IsCategoryRequired
        {
            get { return this.m_bCatSelectionRequired; }
            set { this.m_bCatSelectionRequired = value; }
        }

        /// <summary>
        /// Gets/sets the taxonomy TaxonomyBaseData[] TaxonomyBaseData objects.
        /// </summary>
        public TaxonomyBaseData[] FolderTaxonomy
        {
            get { return this.m_objTaxonomy; }
            set { this.m_objTaxonomy = value; }
        }

        /// <summary>
        /// Gets/sets the content flags FlagDefData[] content flag objects.
        /// </summary>
        public FlagDefData[] FolderFlags
        {
            get { return this.m_objFlags; }
            set { this.m_objFlags = value; }
        }

        /// <summary>
        /// Gets the folder ID from which the IsContentSearchable settings are inherited.
        /// </summary>
        public long IsContentSearchableInheritedFrom
        {
            get { return this.m_bIscontentSearchableInheritedFrom; }
            set { this.m_bIscontentSearchableInheritedFrom = value; }
        }
        /// <summary>
        /// A True value indicates that IsContentSearchable settings are inherited
        /// </summary>
        public bool IsContentSearchableInherited
        {
            get { return this.m_bIscontentSearchableInherited; }
            set { this.m_bIscontentSearchableInherited = value; }
        }
        /// <summary>
        /// A True value indicates that the content is searchable.
        /// </summary>
        public bool IscontentSearchable
        {
            get { return this.m_bIscontentSearchable; }
            set { this.m_bIscontentSearchable = value; }
        }

        /// <summary>
        /// Represent where the content is retrieved from.
        /// 0: content block type only=0
        /// 1: search engine type only
        /// 2: both
        /// </summary>
        public int DisplaySettings
        {
            // Any int is accepted. The 0/1/2 meanings in the summary are not enforced here.
            get { return this.m_bDisplaySettings; }
            set { this.m_bDisplaySettings = value; }
        }

        /// <summary>
        /// Gets the folder ID from which the DisplaySettings settings are inherited from.
        /// </summary>
        public long DisplaySettingsInheritedFrom
        {
            get { return this.m_bDisplaySettingsFrom; }
            set { this.m_bDisplaySettingsFrom = value; }
        }

        /// <summary>
        /// List API Folders where is Display_Type cell has inherited value in ek_Folders table
        /// </summary>
        public bool IsDisplaySettingsInherited
        {
            get { return this.m_bIsDisplaySettingInherited; }
            set { this.m_bIsDisplaySettingInherited = value; }
        }
        #endregion Properities

        #region Functions
     
        /// <summary>
        /// Collects every rule that fails instead of stopping at the first one, so a caller can
        /// show all problems together. An empty result means the folder is valid. A freshly
        /// constructed instance fails only the name rule, because the inherited flags default to
        /// true and the approval method and private flag default to 0 and false.
        /// </summary>
        public override ValidationResults Validate()
        {
            ValidationResults validationresult = new ValidationResults();
            // Length counts UTF-16 code units, so 100 is the limit in chars, not in visible
            // characters. For example, a 101-char name fails and a 100-char name passes.
            if ((String.IsNullOrEmpty(this.Name)) || (this.Name.Length > 100))
            {
                // Only this result carries a key; every other result here passes null for the key,
                // tag and validator.
                validationresult.AddResult(new ValidationResult(GetMessage("Folder Name Required and Max Length"), this, "0e476833-607a-470b-8365-2106a4f5c403", null, null));
            }
            // The character class rejects colon, backslash, forward slash, asterisk, question
            // mark, less-than, greater-than, pipe, ampersand, apostrophe and percent. In a
            // verbatim string, "\\" reaches the regex as an escaped backslash and "\<" as a
            // literal '<'.
            string pattern = @"[:\\/*?\<>|&'%]";
            // The null or empty check keeps a null name away from Regex.IsMatch, which throws on
            // null input. An empty name therefore reports only the length rule, while a name that
            // is both too long and has a bad character reports both rules.
            if (!String.IsNullOrEmpty(this.Name) && Regex.IsMatch(this.Name, pattern))
            {
                validationresult.AddResult(new ValidationResult("Folder name can't include ('\\', '/', ':', '*', '?', ' \" ', '<', '>', '|', '&', ''', '%').", this, null, null, null));
            }
           // A template ID is demanded only when the template is not inherited, and zero or a
           // negative value counts as missing. With the default IsTemplateInherited of true,
           // TemplateId is never checked.
           if ((!this.IsTemplateInherited) && (this.TemplateId<=0))
            {
                validationresult.AddResult(new ValidationResult(GetMessage("Template ID Required"), this, null, null, null));
            }
            if (this.IsCategoryRequired)
            {
                // A null array and an empty array are treated alike, so both fail when a category
                // is required.
                if (this.FolderTaxonomy == null || this.FolderTaxonomy.Length == 0)
                {
                    validationresult.AddResult(new ValidationResult(GetMessage("Taxonomy Required"), this, null, null, null));
                }
            }

            // Per the ApprovalMethod remarks, 1 means review/single. Inherited permissions
            // together with that approval method are reported as a conflict, and so are inherited
            // permissions with private content in the next rule.
            if (this.IsPermissionsInherited && this.ApprovalMethod == 1)
            {
                validationresult.AddResult(new ValidationResult(GetMessage("IsPermissionsInherited not required for approvalmethod"), this, null, null, null));
            }

            if (this.IsPermissionsInherited && this.PrivateContent)
            {
                validationresult.AddResult(new ValidationResult(GetMessage("IsPermissionsInherited not required for PrivateContent"), this, null, null, null));
            }

            return validationresult;
        }

        /// <summary>
        /// Only a negative Id fails here, so an Id of 0 passes this check.
        /// </summary>
        public ValidationResults ValidateId()
        {
            ValidationResults validationresult = new ValidationResults();
            if (Id < 0)
            {
                validationresult.AddResult(new ValidationResult(GetMessage("folderdata object folder id required"), this, null, null, null));
            }
            return validationresult;
        }
        #endregion Functions
    }
}
