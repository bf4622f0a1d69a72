namespace Jallavik.WindowsServices.Core.ContentService {
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FlagDefData {
        
        private string m_strNameField;
        
        private string m_strDescriptionField;
        
        private bool m_bHiddenField;
        
        private int idField;
        
        private int languageField;
        
        private string nameField;
        
        private string descriptionField;
        
        private bool hiddenField;
        
        private FlagItemData[] itemsField;
        
        public string m_strName {
            get {
                return this.m_strNameField;
            }
            set {
                this.m_strNameField = value;
            }
        }
        
        public string m_strDescription {
            get {
                return this.m_strDescriptionField;
            }
            set {
                this.m_strDescriptionField = value;
            }
        }
        
        public bool m_bHidden {
            get {
                return this.m_bHiddenField;
            }
            set {
                this.m_bHiddenField = value;
            }
        }
        
        public int ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public int Language {
            get {
                return this.languageField;
            }
            set {
                this.languageField = value;
            }
        }
        
        public string Name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
            }
        }
        
        public bool Hidden {
            get {
                return this.hiddenField;
            }
            set {
                this.hiddenField = value;
            }
        }
        
        public FlagItemData[] Items {
            get {
                return this.itemsField;
            }
            set {
                this.itemsField = value;
            }
        }
    }
    
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TaxonomyBaseData {
        
        private long taxonomyIdField;
        
        private string taxonomyNameField;
        
        private TaxonomyType taxonomyTypeField;
        
        private int taxonomyLanguageField;
        
        private string taxonomyLanguageNameField;
        
        private string taxonomyDescriptionField;
        
        private long taxonomyParentIdField;
        
        private int taxonomyLevelField;
        
        private string taxonomyPathField;
        
        private System.DateTime taxonomyCreatedDateField;
        
        private int taxonomyItemCountField;
        
        private bool taxonomyHasChildrenField;
        
        private long templateIdField;
        
        private string templateNameField;
        
        private bool templateInheritedField;
        
        private long templateInheritedFromField;
        
        public long TaxonomyId {
            get {
                return this.taxonomyIdField;
            }
            set {
                this.taxonomyIdField = value;
            }
        }
        
        public string TaxonomyName {
            get {
                return this.taxonomyNameField;
            }
            set {
                this.taxonomyNameField = value;
            }
        }
        
        public TaxonomyType TaxonomyType {
            get {
                return this.taxonomyTypeField;
            }
            set {
                this.taxonomyTypeField = value;
            }
        }
        
        public int TaxonomyLanguage {
            get {
                return this.taxonomyLanguageField;
            }
            set {
                this.taxonomyLanguageField = value;
            }
        }
        
        public string TaxonomyLanguageName {
            get {
                return this.taxonomyLanguageNameField;
            }
            set {
                this.taxonomyLanguageNameField = value;
            }
        }
        
        public string TaxonomyDescription {
            get {
                return this.taxonomyDescriptionField;
            }
            set {
                this.taxonomyDescriptionField = value;
            }
        }
        
        public long TaxonomyParentId {
            get {
                return this.taxonomyParentIdField;
            }
            set {
                this.taxonomyParentIdField = value;
            }
        }
        
        public int TaxonomyLevel {
            get {
                return this.taxonomyLevelField;
            }
            set {
                this.taxonomyLevelField = value;
            }
        }
        
        public string TaxonomyPath {
            get {
                return this.taxonomyPathField;
            }
            set {
                this.taxonomyPathField = value;
            }
        }
        
        public System.DateTime TaxonomyCreatedDate {
            get {
                return this.taxonomyCreatedDateField;
            }
            set {
                this.taxonomyCreatedDateField = value;
            }
        }
        
        public int TaxonomyItemCount {
            get {
                return this.taxonomyItemCountField;
            }
            set {
                this.taxonomyItemCountField = value;
            }
        }
        
        public bool TaxonomyHasChildren {
            get {
                return this.taxonomyHasChildrenField;
            }
            set {
                this.taxonomyHasChildrenField = value;
            }
        }
        
        public long TemplateId {
            get {
                return this.templateIdField;
            }
            set {
                this.templateIdField = value;
            }
        }
        
        public string TemplateName {
            get {
                return this.templateNameField;
            }
            set {
                this.templateNameField = value;
            }
        }
        
        public bool TemplateInherited {
            get {
                return this.templateInheritedField;
            }
            set {
                this.templateInheritedField = value;
            }
        }
        
        public long TemplateInheritedFrom {
            get {
                return this.templateInheritedFromField;
            }
            set {
                this.templateInheritedFromField = value;
            }
        }
    }
    
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class SitemapPath {
        
        private string titleField;
        
        private string urlField;
        
        private string descriptionField;
        
        private int orderField;
        
        private long folderIdField;
        
        private int languageField;
        
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        public string Url {
            get {
                return this.urlField;
            }
            set {
                this.urlField = value;
            }
        }
        
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
            }
        }
        
        public int Order {
            get {
                return this.orderField;
            }
            set {
                this.orderField = value;
            }
        }
        
        public long FolderId {
            get {
                return this.folderIdField;
            }
            set {
                this.folderIdField = value;
            }
        }
        
        public int Language {
            get {
                return this.languageField;
            }
            set {
                this.languageField = value;
            }
        }
    }

    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FolderData {
        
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
        
        public long Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public long TemplateId {
            get {
                return this.templateIdField;
            }
            set {
                this.templateIdField = value;
            }
        }
        
        public long ParentId {
            get {
                return this.parentIdField;
            }
            set {
                this.parentIdField = value;
            }
        }
        
        public string NameWithPath {
            get {
                return this.nameWithPathField;
            }
            set {
                this.nameWithPathField = value;
            }
        }
        
        public string Name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
            }
        }
        
        public bool Inherited {
            get {
                return this.inheritedField;
            }
            set {
                this.inheritedField = value;
            }
        }
        
        public long InheritedFrom {
            get {
                return this.inheritedFromField;
            }
            set {
                this.inheritedFromField = value;
            }
        }
        
        public bool PrivateContent {
            get {
                return this.privateContentField;
            }
            set {
                this.privateContentField = value;
            }
        }
        
        public bool XmlInherited {
            get {
                return this.xmlInheritedField;
            }
            set {
                this.xmlInheritedField = value;
            }
        }
        
        public long XmlInheritedFrom {
            get {
                return this.xmlInheritedFromField;
            }
            set {
                this.xmlInheritedFromField = value;
            }
        }
        
        public XmlConfigData[] XmlConfiguration {
            get {
                return this.xmlConfigurationField;
            }
            set {
                this.xmlConfigurationField = value;
            }
        }
        
        public string StyleSheet {
            get {
                return this.styleSheetField;
            }
            set {
                this.styleSheetField = value;
            }
        }
        
        public string TemplateFileName {
            get {
                return this.templateFileNameField;
            }
            set {
                this.templateFileNameField = value;
            }
        }
        
        public bool StyleSheetInherited {
            get {
                return this.styleSheetInheritedField;
            }
            set {
                this.styleSheetInheritedField = value;
            }
        }
        
        public bool TemplateInherited {
            get {
                return this.templateInheritedField;
            }
            set {
                this.templateInheritedField = value;
            }
        }
        
        public int ApprovalMethod {
            get {
                return this.approvalMethodField;
            }
            set {
                this.approvalMethodField = value;
            }
        }
        
        public FolderData[] ChildFolders {
            get {
                return this.childFoldersField;
            }
            set {
                this.childFoldersField = value;
            }
        }
        
        public long MetaInheritedFrom {
            get {
                return this.metaInheritedFromField;
            }
            set {
                this.metaInheritedFromField = value;
            }
        }
        
        public int MetaInherited {
            get {
                return this.metaInheritedField;
            }
            set {
                this.metaInheritedField = value;
            }
        }
        
        public bool HasChildren {
            get {
                return this.hasChildrenField;
            }
            set {
                this.hasChildrenField = value;
            }
        }
        
        public bool PublishPdfEnabled {
            get {
                return this.publishPdfEnabledField;
            }
            set {
                this.publishPdfEnabledField = value;
            }
        }
        
        public bool PublishPdfActive {
            get {
                return this.publishPdfActiveField;
            }
            set {
                this.publishPdfActiveField = value;
            }
        }
        
        public bool PublishHtmlActive {
            get {
                return this.publishHtmlActiveField;
            }
            set {
                this.publishHtmlActiveField = value;
            }
        }
        
        public PermissionData Permissions {
            get {
                return this.permissionsField;
            }
            set {
                this.permissionsField = value;
            }
        }
        
        public int UpdatedContent {
            get {
                return this.updatedContentField;
            }
            set {
                this.updatedContentField = value;
            }
        }
        
        public int TotalContent {
            get {
                return this.totalContentField;
            }
            set {
                this.totalContentField = value;
            }
        }
        
        public bool IsDomainFolder {
            get {
                return this.isDomainFolderField;
            }
            set {
                this.isDomainFolderField = value;
            }
        }
        
        public string DomainStaging {
            get {
                return this.domainStagingField;
            }
            set {
                this.domainStagingField = value;
            }
        }
        
        public string DomainProduction {
            get {
                return this.domainProductionField;
            }
            set {
                this.domainProductionField = value;
            }
        }
        
        public int FolderType {
            get {
                return this.folderTypeField;
            }
            set {
                this.folderTypeField = value;
            }
        }
        
        public int SitemapInherited {
            get {
                return this.sitemapInheritedField;
            }
            set {
                this.sitemapInheritedField = value;
            }
        }
        
        public long SitemapInheritedFrom {
            get {
                return this.sitemapInheritedFromField;
            }
            set {
                this.sitemapInheritedFromField = value;
            }
        }
        
        public SitemapPath[] SitemapPath {
            get {
                return this.sitemapPathField;
            }
            set {
                this.sitemapPathField = value;
            }
        }
        
        public int ReplicationMethod {
            get {
                return this.replicationMethodField;
            }
            set {
                this.replicationMethodField = value;
            }
        }
        
        public bool IsCommunityFolder {
            get {
                return this.isCommunityFolderField;
            }
            set {
                this.isCommunityFolderField = value;
            }
        }
        
        public long TaxonomyInheritedFrom {
            get {
                return this.taxonomyInheritedFromField;
            }
            set {
                this.taxonomyInheritedFromField = value;
            }
        }
        
        public bool TaxonomyInherited {
            get {
                return this.taxonomyInheritedField;
            }
            set {
                this.taxonomyInheritedField = value;
            }
        }
        
        public long FlagInheritedFrom {
            get {
                return this.flagInheritedFromField;
            }
            set {
                this.flagInheritedFromField = value;
            }
        }
        
        public bool FlagInherited {
            get {
                return this.flagInheritedField;
            }
            set {
                this.flagInheritedField = value;
            }
        }
        
        public bool CategoryRequired {
            get {
                return this.categoryRequiredField;
            }
            set {
                this.categoryRequiredField = value;
            }
        }
        
        public TaxonomyBaseData[] FolderTaxonomy {
            get {
                return this.folderTaxonomyField;
            }
            set {
                this.folderTaxonomyField = value;
            }
        }
        
        public FlagDefData[] FolderFlags {
            get {
                return this.folderFlagsField;
            }
            set {
                this.folderFlagsField = value;
            }
        }
    }
    
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XmlConfigData {
        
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
        
        private System.DateTime lastEditDateField;
        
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
        
        public long Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
            }
        }
        
        public string EditXslt {
            get {
                return this.editXsltField;
            }
            set {
                this.editXsltField = value;
            }
        }
        
        public string SaveXslt {
            get {
                return this.saveXsltField;
            }
            set {
                this.saveXsltField = value;
            }
        }
        
        public string Xslt1 {
            get {
                return this.xslt1Field;
            }
            set {
                this.xslt1Field = value;
            }
        }
        
        public string Xslt2 {
            get {
                return this.xslt2Field;
            }
            set {
                this.xslt2Field = value;
            }
        }
        
        public string Xslt3 {
            get {
                return this.xslt3Field;
            }
            set {
                this.xslt3Field = value;
            }
        }
        
        public string Xslt4 {
            get {
                return this.xslt4Field;
            }
            set {
                this.xslt4Field = value;
            }
        }
        
        public string Xslt5 {
            get {
                return this.xslt5Field;
            }
            set {
                this.xslt5Field = value;
            }
        }
        
        public string XmlSchema {
            get {
                return this.xmlSchemaField;
            }
            set {
                this.xmlSchemaField = value;
            }
        }
        
        public string XmlNameSpace {
            get {
                return this.xmlNameSpaceField;
            }
            set {
                this.xmlNameSpaceField = value;
            }
        }
        
        public string XmlAdvConfig {
            get {
                return this.xmlAdvConfigField;
            }
            set {
                this.xmlAdvConfigField = value;
            }
        }
        
        public string DateCreated {
            get {
                return this.dateCreatedField;
            }
            set {
                this.dateCreatedField = value;
            }
        }
        
        public string DisplayDateCreated {
            get {
                return this.displayDateCreatedField;
            }
            set {
                this.displayDateCreatedField = value;
            }
        }
        
        public System.DateTime LastEditDate {
            get {
                return this.lastEditDateField;
            }
            set {
                this.lastEditDateField = value;
            }
        }
        
        public string DisplayLastEditDate {
            get {
                return this.displayLastEditDateField;
            }
            set {
                this.displayLastEditDateField = value;
            }
        }
        
        public int UserId {
            get {
                return this.userIdField;
            }
            set {
                this.userIdField = value;
            }
        }
        
        public string EditorFirstName {
            get {
                return this.editorFirstNameField;
            }
            set {
                this.editorFirstNameField = value;
            }
        }
        
        public string EditorLastName {
            get {
                return this.editorLastNameField;
            }
            set {
                this.editorLastNameField = value;
            }
        }
        
        public string PhysicalPath {
            get {
                return this.physicalPathField;
            }
            set {
                this.physicalPathField = value;
            }
        }
        
        public string LogicalPath {
            get {
                return this.logicalPathField;
            }
            set {
                this.logicalPathField = value;
            }
        }
        
        public string DefaultXslt {
            get {
                return this.defaultXsltField;
            }
            set {
                this.defaultXsltField = value;
            }
        }
        
        public string PackageXslt {
            get {
                return this.packageXsltField;
            }
            set {
                this.packageXsltField = value;
            }
        }
        
        public string PackageDisplayXslt {
            get {
                return this.packageDisplayXsltField;
            }
            set {
                this.packageDisplayXsltField = value;
            }
        }
        
        public string DesignStyleSheet {
            get {
                return this.designStyleSheetField;
            }
            set {
                this.designStyleSheetField = value;
            }
        }
        
        public bool IsDefault {
            get {
                return this.isDefaultField;
            }
            set {
                this.isDefaultField = value;
            }
        }
        
        public string FieldList {
            get {
                return this.fieldListField;
            }
            set {
                this.fieldListField = value;
            }
        }
    }
    
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FolderReturn {
        
        private FolderData folderDataItemField;
        
        private string fileTypesField;
        
        private string machineNameField;
        
        private string xmlTitleField;
        
        private string errorMsgField;
        
        private bool isMembershipField;
        
        private bool isXmlReqField;
        
        public FolderData FolderDataItem {
            get {
                return this.folderDataItemField;
            }
            set {
                this.folderDataItemField = value;
            }
        }
        
        public string FileTypes {
            get {
                return this.fileTypesField;
            }
            set {
                this.fileTypesField = value;
            }
        }
        
        public string MachineName {
            get {
                return this.machineNameField;
            }
            set {
                this.machineNameField = value;
            }
        }
        
        public string XmlTitle {
            get {
                return this.xmlTitleField;
            }
            set {
                this.xmlTitleField = value;
            }
        }
        
        public string errorMsg {
            get {
                return this.errorMsgField;
            }
            set {
                this.errorMsgField = value;
            }
        }
        
        public bool isMembership {
            get {
                return this.isMembershipField;
            }
            set {
                this.isMembershipField = value;
            }
        }
        
        public bool isXmlReq {
            get {
                return this.isXmlReqField;
            }
            set {
                this.isXmlReqField = value;
            }
        }
    }
    
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class TemplateData {
        
        private long idField;
        
        private string fileNameField;
        
        private TemplateType typeField;
        
        private TemplateSubType subTypeField;
        
        public long Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public string FileName {
            get {
                return this.fileNameField;
            }
            set {
                this.fileNameField = value;
            }
        }
        
        public TemplateType Type {
            get {
                return this.typeField;
            }
            set {
                this.typeField = value;
            }
        }
        
        public TemplateSubType SubType {
            get {
                return this.subTypeField;
            }
            set {
                this.subTypeField = value;
            }
        }
    }
}
