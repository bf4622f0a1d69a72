using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Xml.Serialization;

namespace Jallavik.WindowsServices.Core.Search
{
    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [XmlType(Namespace = "http://tempuri.org/")]
    [DesignerCategory("code")]
    public class ContentMetaData
    {
        private int typeIdField;
        private string textField;
        private string typeNameField;
        private string titleField;
        private string defaultTextField;
        private bool requiredField;
        private string tagTypeField;
        private bool editableField;
        private string separaterField;
        private bool caseSensitiveField;
        private bool removeDuplicateField;
        private bool searchAllowedField;
        private bool metaDisplayField;
        private int languageField;
        private string selectableTextField;
        private bool allowMultiField;
        private bool isSelectableOnlyField;
        private bool metaDisplayEEField;
        private int blogMetaTypeField;

        public int TypeId
        {
            get { return typeIdField; }
            set { typeIdField = value; }
        }

        public string Text
        {
            get { return textField; }
            set { textField = value; }
        }

        public string TypeName
        {
            get { return typeNameField; }
            set { typeNameField = value; }
        }

        public string Title
        {
            get { return titleField; }
            set { titleField = value; }
        }

        public string DefaultText
        {
            get { return defaultTextField; }
            set { defaultTextField = value; }
        }

        public bool Required
        {
            get { return requiredField; }
            set { requiredField = value; }
        }

        public string TagType
        {
            get { return tagTypeField; }
            set { tagTypeField = value; }
        }

        public bool Editable
        {
            get { return editableField; }
            set { editableField = value; }
        }

        public string Separater
        {
            get { return separaterField; }
            set { separaterField = value; }
        }

        public bool CaseSensitive
        {
            get { return caseSensitiveField; }
            set { caseSensitiveField = value; }
        }

        public bool RemoveDuplicate
        {
            get { return removeDuplicateField; }
            set { removeDuplicateField = value; }
        }

        public bool SearchAllowed
        {
            get { return searchAllowedField; }
            set { searchAllowedField = value; }
        }

        public bool MetaDisplay
        {
            get { return metaDisplayField; }
            set { metaDisplayField = value; }
        }

        public int Language
        {
            get { return languageField; }
            set { languageField = value; }
        }

        public string SelectableText
        {
            get { return selectableTextField; }
            set { selectableTextField = value; }
        }

        public bool AllowMulti
        {
            get { return allowMultiField; }
            set { allowMultiField = value; }
        }

        public bool IsSelectableOnly
        {
            get { return isSelectableOnlyField; }
            set { isSelectableOnlyField = value; }
        }

        public bool MetaDisplayEE
        {
            get { return metaDisplayEEField; }
            set { metaDisplayEEField = value; }
        }

        public int BlogMetaType
        {
            get { return blogMetaTypeField; }
            set { blogMetaTypeField = value; }
        }
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [XmlType(Namespace = "http://tempuri.org/")]
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class XmlConfigData
    {
        private long idField;
        private string titleField;
        private string descriptionField;
        private string editXsltField;
        private string saveXsltField;
        private string xslt1Field;
        private string xslt2Field;
        private string xslt3Field;
        private string xslt4Field;
        private string xslt5Field;
        private string xmlSchemaField;
        private string xmlNameSpaceField;
        private string xmlAdvConfigField;
        private string dateCreatedField;
        private string displayDateCreatedField;
        private DateTime lastEditDateField;
        private string displayLastEditDateField;
        private int userIdField;
        private string editorFirstNameField;
        private string editorLastNameField;
        private string physicalPathField;
        private string logicalPathField;
        private string defaultXsltField;
        private string packageXsltField;
        private string packageDisplayXsltField;
        private string designStyleSheetField;
        private bool isDefaultField;
        private string fieldListField;

        public long Id
        {
            get { return idField; }
            set { idField = value; }
        }

        public string Title
        {
            get { return titleField; }
            set { titleField = value; }
        }

        public string Description
        {
            get { return descriptionField; }
            set { descriptionField = value; }
        }

        public string EditXslt
        {
            get { return editXsltField; }
            set { editXsltField = value; }
        }

        public string SaveXslt
        {
            get { return saveXsltField; }
            set { saveXsltField = value; }
        }

        public string Xslt1
        {
            get { return xslt1Field; }
            set { xslt1Field = value; }
        }

        public string Xslt2
        {
            get { return xslt2Field; }
            set { xslt2Field = value; }
        }

        public string Xslt3
        {
            get { return xslt3Field; }
            set { xslt3Field = value; }
        }

        public string Xslt4
        {
            get { return xslt4Field; }
            set { xslt4Field = value; }
        }

        public string Xslt5
        {
            get { return xslt5Field; }
            set { xslt5Field = value; }
        }

        public string XmlSchema
        {
            get { return xmlSchemaField; }
            set { xmlSchemaField = value; }
        }

        public string XmlNameSpace
        {
            get { return xmlNameSpaceField; }
            set { xmlNameSpaceField = value; }
        }

        public string XmlAdvConfig
        {
            get { return xmlAdvConfigField; }
            set { xmlAdvConfigField = value; }
        }

        public string DateCreated
        {
            get { return dateCreatedField; }
            set { dateCreatedField = value; }
        }

        public string DisplayDateCreated
        {
            get { return displayDateCreatedField; }
            set { displayDateCreatedField = value; }
        }

        public DateTime LastEditDate
        {
            get { return lastEditDateField; }
            set { lastEditDateField = value; }
        }

        public string DisplayLastEditDate
        {
            get { return displayLastEditDateField; }
            set { displayLastEditDateField = value; }
        }

        public int UserId
        {
            get { return userIdField; }
            set { userIdField = value; }
        }

        public string EditorFirstName
        {
            get { return editorFirstNameField; }
            set { editorFirstNameField = value; }
        }

        public string EditorLastName
        {
            get { return editorLastNameField; }
            set { editorLastNameField = value; }
        }

        public string PhysicalPath
        {
            get { return physicalPathField; }
            set { physicalPathField = value; }
        }

        public string LogicalPath
        {
            get { return logicalPathField; }
            set { logicalPathField = value; }
        }

        public string DefaultXslt
        {
            get { return defaultXsltField; }
            set { defaultXsltField = value; }
        }

        public string PackageXslt
        {
            get { return packageXsltField; }
            set { packageXsltField = value; }
        }

        public string PackageDisplayXslt
        {
            get { return packageDisplayXsltField; }
            set { packageDisplayXsltField = value; }
        }

        public string DesignStyleSheet
        {
            get { return designStyleSheetField; }
            set { designStyleSheetField = value; }
        }

        public bool IsDefault
        {
            get { return isDefaultField; }
            set { isDefaultField = value; }
        }

        public string FieldList
        {
            get { return fieldListField; }
            set { fieldListField = value; }
        }
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [XmlType(Namespace = "http://tempuri.org/")]
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class TemplateData
    {
        private long idField;
        private string fileNameField;
        private TemplateType typeField;
        private TemplateSubType subTypeField;

        public long Id
        {
            get { return idField; }
            set { idField = value; }
        }

        public string FileName
        {
            get { return fileNameField; }
            set { fileNameField = value; }
        }

        public TemplateType Type
        {
            get { return typeField; }
            set { typeField = value; }
        }

        public TemplateSubType SubType
        {
            get { return subTypeField; }
            set { subTypeField = value; }
        }
    }

    [Serializable]
    [XmlInclude(typeof(UserData))]
    [XmlType(Namespace = "http://tempuri.org/")]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class UserBaseData
    {
        private string avatarField;
        private long idField;
        private string usernameField;
        private string firstNameField;
        private string lastNameField;
        private string domainField;
        private string displayUserNameField;
        private string passwordField;
        private string displayNameField;
        private string emailField;
        private string addressField;
        private double latitudeField;
        private double longitudeField;

        public string Avatar
        {
            get { return avatarField; }
            set { avatarField = value; }
        }

        public long Id
        {
            get { return idField; }
            set { idField = value; }
        }

        public string Username
        {
            get { return usernameField; }
            set { usernameField = value; }
        }

        public string FirstName
        {
            get { return firstNameField; }
            set { firstNameField = value; }
        }

        public string LastName
        {
            get { return lastNameField; }
            set { lastNameField = value; }
        }

        public string Domain
        {
            get { return domainField; }
            set { domainField = value; }
        }

        public string DisplayUserName
        {
            get { return displayUserNameField; }
            set { displayUserNameField = value; }
        }

        public string Password
        {
            get { return passwordField; }
            set { passwordField = value; }
        }

        public string DisplayName
        {
            get { return displayNameField; }
            set { displayNameField = value; }
        }

        public string Email
        {
            get { return emailField; }
            set { emailField = value; }
        }

        public string Address
        {
            get { return addressField; }
            set { addressField = value; }
        }

        public double Latitude
        {
            get { return latitudeField; }
            set { latitudeField = value; }
        }

        public double Longitude
        {
            get { return longitudeField; }
            set { longitudeField = value; }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [XmlType(Namespace = "http://tempuri.org/")]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [DesignerCategory("code")]
    public class UserData : UserBaseData
    {
        private short loginAttemptsField;
        private string dateCreatedField;
        private string lastLoginDateField;
        private string pathField;
        private string signatureField;
        private bool acceptedTermsField;
        private UserPreferenceData userPreferenceField;
        private bool isMemberShipField;
        private string loginIdentificationField;
        private string languageNameField;
        private int languageIdField;
        private bool isDisableMessageField;
        private string editorOptionField;
        private string adUserNameField;
        private UserRank rankField;
        private CustomAttribute[] attributeListField;

        public short LoginAttempts
        {
            get { return loginAttemptsField; }
            set { loginAttemptsField = value; }
        }

        public string DateCreated
        {
            get { return dateCreatedField; }
            set { dateCreatedField = value; }
        }

        public string LastLoginDate
        {
            get { return lastLoginDateField; }
            set { lastLoginDateField = value; }
        }

        public string Path
        {
            get { return pathField; }
            set { pathField = value; }
        }

        public string Signature
        {
            get { return signatureField; }
            set { signatureField = value; }
        }

        public bool AcceptedTerms
        {
            get { return acceptedTermsField; }
            set { acceptedTermsField = value; }
        }

        public UserPreferenceData UserPreference
        {
            get { return userPreferenceField; }
            set { userPreferenceField = value; }
        }

        public bool IsMemberShip
        {
            get { return isMemberShipField; }
            set { isMemberShipField = value; }
        }

        public string LoginIdentification
        {
            get { return loginIdentificationField; }
            set { loginIdentificationField = value; }
        }

        public string LanguageName
        {
            get { return languageNameField; }
            set { languageNameField = value; }
        }

        public int LanguageId
        {
            get { return languageIdField; }
            set { languageIdField = value; }
        }

        public bool IsDisableMessage
        {
            get { return isDisableMessageField; }
            set { isDisableMessageField = value; }
        }

        public string EditorOption
        {
            get { return editorOptionField; }
            set { editorOptionField = value; }
        }

        public string AdUserName
        {
            get { return adUserNameField; }
            set { adUserNameField = value; }
        }

        public UserRank Rank
        {
            get { return rankField; }
            set { rankField = value; }
        }

        public CustomAttribute[] AttributeList
        {
            get { return attributeListField; }
            set { attributeListField = value; }
        }
    }

    [Serializable]
    [XmlType(Namespace = "http://tempuri.org/")]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class UserPreferenceData
    {
        private string templateField;
        private string folderPathField;
        private string displayBordersField;
        private string displayTitleTextField;
        private string folderIdField;
        private int widthField;
        private int heightField;
        private bool forceSettingField;
        private int pageSizeField;

        public string Template
        {
            get { return templateField; }
            set { templateField = value; }
        }

        public string FolderPath
        {
            get { return folderPathField; }
            set { folderPathField = value; }
        }

        public string DisplayBorders
        {
            get { return displayBordersField; }
            set { displayBordersField = value; }
        }

        public string DisplayTitleText
        {
            get { return displayTitleTextField; }
            set { displayTitleTextField = value; }
        }

        public string FolderId
        {
            get { return folderIdField; }
            set { folderIdField = value; }
        }

        public int Width
        {
            get { return widthField; }
            set { widthField = value; }
        }

        public int Height
        {
            get { return heightField; }
            set { heightField = value; }
        }

        public bool ForceSetting
        {
            get { return forceSettingField; }
            set { forceSettingField = value; }
        }

        public int PageSize
        {
            get { return pageSizeField; }
            set { pageSizeField = value; }
        }
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [XmlType(Namespace = "http://tempuri.org/")]
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class UserRank
    {
        private string nameField;
        private int postsField;
        private string iconImageField;
        private bool startGroupField;
        private FolderData[] appliesToField;

        public string Name
        {
            get { return nameField; }
            set { nameField = value; }
        }

        public int Posts
        {
            get { return postsField; }
            set { postsField = value; }
        }

        public string IconImage
        {
            get { return iconImageField; }
            set { iconImageField = value; }
        }

        public bool StartGroup
        {
            get { return startGroupField; }
            set { startGroupField = value; }
        }

        public FolderData[] AppliesTo
        {
            get { return appliesToField; }
            set { appliesToField = value; }
        }
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [DesignerCategory("code")]
    [XmlType(Namespace = "http://tempuri.org/")]
    [DebuggerStepThrough]
    public class FolderData
    {
        private long idField;
        private long templateIdField;
        private long parentIdField;
        private string nameWithPathField;
        private string nameField;
        private string descriptionField;
        private bool inheritedField;
        private long inheritedFromField;
        private bool privateContentField;
        private bool xmlInheritedField;
        private long xmlInheritedFromField;
        private XmlConfigData[] xmlConfigurationField;
        private string styleSheetField;
        private string templateFileNameField;
        private bool styleSheetInheritedField;
        private bool templateInheritedField;
        private int approvalMethodField;
        private FolderData[] childFoldersField;
        private long metaInheritedFromField;
        private int metaInheritedField;
        private bool hasChildrenField;
        private bool publishPdfEnabledField;
        private bool publishPdfActiveField;
        private bool publishHtmlActiveField;
        private PermissionData permissionsField;
        private int updatedContentField;
        private int totalContentField;
        private bool isDomainFolderField;
        private string domainStagingField;
        private string domainProductionField;
        private int folderTypeField;
        private int sitemapInheritedField;
        private long sitemapInheritedFromField;
        private SitemapPath[] sitemapPathField;
        private int replicationMethodField;
        private bool isCommunityFolderField;
        private long taxonomyInheritedFromField;
        private bool taxonomyInheritedField;
        private long flagInheritedFromField;
        private bool flagInheritedField;
        private bool categoryRequiredField;
        private TaxonomyBaseData[] folderTaxonomyField;
        private FlagDefData[] folderFlagsField;

        public long Id
        {
            get { return idField; }
            set { idField = value; }
        }

        public long TemplateId
        {
            get { return templateIdField; }
            set { templateIdField = value; }
        }

        public long ParentId
        {
            get { return parentIdField; }
            set { parentIdField = value; }
        }

        public string NameWithPath
        {
            get { return nameWithPathField; }
            set { nameWithPathField = value; }
        }

        public string Name
        {
            get { return nameField; }
            set { nameField = value; }
        }

        public string Description
        {
            get { return descriptionField; }
            set { descriptionField = value; }
        }

        public bool Inherited
        {
            get { return inheritedField; }
            set { inheritedField = value; }
        }

        public long InheritedFrom
        {
            get { return inheritedFromField; }
            set { inheritedFromField = value; }
        }

        public bool PrivateContent
        {
            get { return privateContentField; }
            set { privateContentField = value; }
        }

        public bool XmlInherited
        {
            get { return xmlInheritedField; }
            set { xmlInheritedField = value; }
        }

        public long XmlInheritedFrom
        {
            get { return xmlInheritedFromField; }
            set { xmlInheritedFromField = value; }
        }

        public XmlConfigData[] XmlConfiguration
        {
            get { return xmlConfigurationField; }
            set { xmlConfigurationField = value; }
        }

        public string StyleSheet
        {
            get { return styleSheetField; }
            set { styleSheetField = value; }
        }

        public string TemplateFileName
        {
            get { return templateFileNameField; }
            set { templateFileNameField = value; }
        }

        public bool StyleSheetInherited
        {
            get { return styleSheetInheritedField; }
            set { styleSheetInheritedField = value; }
        }

        public bool TemplateInherited
        {
            get { return templateInheritedField; }
            set { templateInheritedField = value; }
        }

        public int ApprovalMethod
        {
            get { return approvalMethodField; }
            set { approvalMethodField = value; }
        }

        public FolderData[] ChildFolders
        {
            get { return childFoldersField; }
            set { childFoldersField = value; }
        }

        public long MetaInheritedFrom
        {
            get { return metaInheritedFromField; }
            set { metaInheritedFromField = value; }
        }

        public int MetaInherited
        {
            get { return metaInheritedField; }
            set { metaInheritedField = value; }
        }

        public bool HasChildren
        {
            get { return hasChildrenField; }
            set { hasChildrenField = value; }
        }

        public bool PublishPdfEnabled
        {
            get { return publishPdfEnabledField; }
            set { publishPdfEnabledField = value; }
        }

        public bool PublishPdfActive
        {
            get { return publishPdfActiveField; }
            set { publishPdfActiveField = value; }
        }

        public bool PublishHtmlActive
        {
            get { return publishHtmlActiveField; }
            set { publishHtmlActiveField = value; }
        }

        public PermissionData Permissions
        {
            get { return permissionsField; }
            set { permissionsField = value; }
        }

        public int UpdatedContent
        {
            get { return updatedContentField; }
            set { updatedContentField = value; }
        }

        public int TotalContent
        {
            get { return totalContentField; }
            set { totalContentField = value; }
        }

        public bool IsDomainFolder
        {
            get { return isDomainFolderField; }
            set { isDomainFolderField = value; }
        }

        public string DomainStaging
        {
            get { return domainStagingField; }
            set { domainStagingField = value; }
        }

        public string DomainProduction
        {
            get { return domainProductionField; }
            set { domainProductionField = value; }
        }

        public int FolderType
        {
            get { return folderTypeField; }
            set { folderTypeField = value; }
        }

        public int SitemapInherited
        {
            get { return sitemapInheritedField; }
            set { sitemapInheritedField = value; }
        }

        public long SitemapInheritedFrom
        {
            get { return sitemapInheritedFromField; }
            set { sitemapInheritedFromField = value; }
        }

        public SitemapPath[] SitemapPath
        {
            get { return sitemapPathField; }
            set { sitemapPathField = value; }
        }

        public int ReplicationMethod
        {
            get { return replicationMethodField; }
            set { replicationMethodField = value; }
        }

        public bool IsCommunityFolder
        {
            get { return isCommunityFolderField; }
            set { isCommunityFolderField = value; }
        }

        public long TaxonomyInheritedFrom
        {
            get { return taxonomyInheritedFromField; }
            set { taxonomyInheritedFromField = value; }
        }

        public bool TaxonomyInherited
        {
            get { return taxonomyInheritedField; }
            set { taxonomyInheritedField = value; }
        }

        public long FlagInheritedFrom
        {
            get { return flagInheritedFromField; }
            set { flagInheritedFromField = value; }
        }

        public bool FlagInherited
        {
            get { return flagInheritedField; }
            set { flagInheritedField = value; }
        }

        public bool CategoryRequired
        {
            get { return categoryRequiredField; }
            set { categoryRequiredField = value; }
        }

        public TaxonomyBaseData[] FolderTaxonomy
        {
            get { return folderTaxonomyField; }
            set { folderTaxonomyField = value; }
        }

        public FlagDefData[] FolderFlags
        {
            get { return folderFlagsField; }
            set { folderFlagsField = value; }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [XmlType(Namespace = "http://tempuri.org/")]
    [DesignerCategory("code")]
    public class SitemapPath
    {
        private string titleField;
        private string urlField;
        private string descriptionField;
        private int orderField;
        private long folderIdField;
        private int languageField;

        public string Title
        {
            get { return titleField; }
            set { titleField = value; }
        }

        public string Url
        {
            get { return urlField; }
            set { urlField = value; }
        }

        public string Description
        {
            get { return descriptionField; }
            set { descriptionField = value; }
        }

        public int Order
        {
            get { return orderField; }
            set { orderField = value; }
        }

        public long FolderId
        {
            get { return folderIdField; }
            set { folderIdField = value; }
        }

        public int Language
        {
            get { return languageField; }
            set { languageField = value; }
        }
    }

    [Serializable]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [XmlType(Namespace = "http://tempuri.org/")]
    [DebuggerStepThrough]
    [DesignerCategory("code")]
    public class TaxonomyBaseData
    {
        private long taxonomyIdField;
        private string taxonomyNameField;
        private TaxonomyType taxonomyTypeField;
        private int taxonomyLanguageField;
        private string taxonomyLanguageNameField;
        private string taxonomyDescriptionField;
        private long taxonomyParentIdField;
        private int taxonomyLevelField;
        private string taxonomyPathField;
        private DateTime taxonomyCreatedDateField;
        private int taxonomyItemCountField;
        private bool taxonomyHasChildrenField;
        private long templateIdField;
        private string templateNameField;
        private bool templateInheritedField;
        private long templateInheritedFromField;

        public long TaxonomyId
        {
            get { return taxonomyIdField; }
            set { taxonomyIdField = value; }
        }

        public string TaxonomyName
        {
            get { return taxonomyNameField; }
            set { taxonomyNameField = value; }
        }

        public TaxonomyType TaxonomyType
        {
            get { return taxonomyTypeField; }
            set { taxonomyTypeField = value; }
        }

        public int TaxonomyLanguage
        {
            get { return taxonomyLanguageField; }
            set { taxonomyLanguageField = value; }
        }

        public string TaxonomyLanguageName
        {
            get { return taxonomyLanguageNameField; }
            set { taxonomyLanguageNameField = value; }
        }

        public string TaxonomyDescription
        {
            get { return taxonomyDescriptionField; }
            set { taxonomyDescriptionField = value; }
        }

        public long TaxonomyParentId
        {
            get { return taxonomyParentIdField; }
            set { taxonomyParentIdField = value; }
        }

        public int TaxonomyLevel
        {
            get { return taxonomyLevelField; }
            set { taxonomyLevelField = value; }
        }

        public string TaxonomyPath
        {
            get { return taxonomyPathField; }
            set { taxonomyPathField = value; }
        }

        public DateTime TaxonomyCreatedDate
        {
            get { return taxonomyCreatedDateField; }
            set { taxonomyCreatedDateField = value; }
        }

        public int TaxonomyItemCount
        {
            get { return taxonomyItemCountField; }
            set { taxonomyItemCountField = value; }
        }

        public bool TaxonomyHasChildren
        {
            get { return taxonomyHasChildrenField; }
            set { taxonomyHasChildrenField = value; }
        }

        public long TemplateId
        {
            get { return templateIdField; }
            set { templateIdField = value; }
        }

        public string TemplateName
        {
            get { return templateNameField; }
            set { templateNameField = value; }
        }

        public bool TemplateInherited
        {
            get { return templateInheritedField; }
            set { templateInheritedField = value; }
        }

        public long TemplateInheritedFrom
        {
            get { return templateInheritedFromField; }
            set { templateInheritedFromField = value; }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [DesignerCategory("code")]
    [XmlType(Namespace = "http://tempuri.org/")]
    public class FlagDefData
    {
        private string m_strNameField;
        private string m_strDescriptionField;
        private bool m_bHiddenField;
        private int idField;
        private int languageField;
        private string nameField;
        private string descriptionField;
        private bool hiddenField;
        private FlagItemData[] itemsField;

        public string m_strName
        {
            get { return m_strNameField; }
            set { m_strNameField = value; }
        }

        public string m_strDescription
        {
            get { return m_strDescriptionField; }
            set { m_strDescriptionField = value; }
        }

        public bool m_bHidden
        {
            get { return m_bHiddenField; }
            set { m_bHiddenField = value; }
        }

        public int ID
        {
            get { return idField; }
            set { idField = value; }
        }

        public int Language
        {
            get { return languageField; }
            set { languageField = value; }
        }

        public string Name
        {
            get { return nameField; }
            set { nameField = value; }
        }

        public string Description
        {
            get { return descriptionField; }
            set { descriptionField = value; }
        }

        public bool Hidden
        {
            get { return hiddenField; }
            set { hiddenField = value; }
        }

        public FlagItemData[] Items
        {
            get { return itemsField; }
            set { itemsField = value; }
        }
    }

    [Serializable]
    [DebuggerStepThrough]
    [GeneratedCode("System.Xml", "4.0.30319.233")]
    [DesignerCategory("code")]
    [XmlType(Namespace = "http://tempuri.org/")]
    public class FlagItemData
    {
        private int idField;
        private int flagDefinitionIDField;
        private int flagDefinitionLanguageField;
        private int totalFlagsField;
        private int sortOrderField;
        private string nameField;
        private string descriptionField;

        public int ID
        {
            get { return idField; }
            set { idField = value; }
        }

        public int FlagDefinitionID
        {
            get { return flagDefinitionIDField; }
            set { flagDefinitionIDField = value; }
        }

        public int FlagDefinitionLanguage
        {
            get { return flagDefinitionLanguageField; }
            set { flagDefinitionLanguageField = value; }
        }

        public int TotalFlags
        {
            get { return totalFlagsField; }
            set { totalFlagsField = value; }
        }

        public int SortOrder
        {
            get { return sortOrderField; }
            set { sortOrderField = value; }
        }

        public string Name
        {
            get { return nameField; }
            set { nameField = value; }
        }

        public string Description
        {
            get { return descriptionField; }
            set { descriptionField = value; }
        }
    }
}
