namespace Jallavik.WindowsServices.Core.localhost {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System.Xml.Schema;
    using System.ServiceModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public partial class SearchContentItem {
        
        private AssetData assetInfoField;
        
        private long idField;
        
        private string contentTextField;
        
        private string itemStatusField;
        
        private int languageIDField;
        
        private string titleField;
        
        private System.DateTime dateCreatedField;
        
        private string displayDateCreatedField;
        
        private string lastEditorLnameField;
        
        private string lastEditorFnameField;
        
        private System.DateTime dateModifiedField;
        
        private string displayDateModifiedField;
        
        private string templateFileNameField;
        
        private string quickLinkField;
        
        private string teaserField;
        
        private long folderIDField;
        
        private string folderPathField;
        
        private string goLiveDateField;
        
        private string endDateField;
        
        private string sizeField;
        
        private string rankField;
        
        private bool privateContentField;
        
        private CMSContentType contentTypeField;
        
        private long libraryIDField;
        
        private long libraryParentIDField;
        
        private int libraryTypeIDField;
        
        private string libraryFileNameField;
        
        private string libraryThumbnailField;
        
        private string libraryTitleField;
        
        private PermissionData permissionsField;
        
        private string assetVersionField;
        
        private string imageField;
        
        private string imageThumbnailField;
        
        public AssetData AssetInfo {
            get {
                return this.assetInfoField;
            }
            set {
                this.assetInfoField = value;
            }
        }
        
        public long ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public string ContentText {
            get {
                return this.contentTextField;
            }
            set {
                this.contentTextField = value;
            }
        }
        
        public string ItemStatus {
            get {
                return this.itemStatusField;
            }
            set {
                this.itemStatusField = value;
            }
        }
        
        public int LanguageID {
            get {
                return this.languageIDField;
            }
            set {
                this.languageIDField = value;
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
        
        public System.DateTime DateCreated {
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
        
        public string LastEditorLname {
            get {
                return this.lastEditorLnameField;
            }
            set {
                this.lastEditorLnameField = value;
            }
        }
        
        public string LastEditorFname {
            get {
                return this.lastEditorFnameField;
            }
            set {
                this.lastEditorFnameField = value;
            }
        }
        
        public System.DateTime DateModified {
            get {
                return this.dateModifiedField;
            }
            set {
                this.dateModifiedField = value;
            }
        }
        
        public string DisplayDateModified {
            get {
                return this.displayDateModifiedField;
            }
            set {
                this.displayDateModifiedField = value;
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
        
        public string QuickLink {
            get {
                return this.quickLinkField;
            }
            set {
                this.quickLinkField = value;
            }
        }
        
        public string Teaser {
            get {
                return this.teaserField;
            }
            set {
                this.teaserField = value;
            }
        }
        
        public long FolderID {
            get {
                return this.folderIDField;
            }
            set {
                this.folderIDField = value;
            }
        }
        
        public string FolderPath {
            get {
                return this.folderPathField;
            }
            set {
                this.folderPathField = value;
            }
        }
        
        public string GoLiveDate {
            get {
                return this.goLiveDateField;
            }
            set {
                this.goLiveDateField = value;
            }
        }
        
        public string EndDate {
            get {
                return this.endDateField;
            }
            set {
                this.endDateField = value;
            }
        }
        
        public string Size {
            get {
                return this.sizeField;
            }
            set {
                this.sizeField = value;
            }
        }
        
        public string Rank {
            get {
                return this.rankField;
            }
            set {
                this.rankField = value;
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
        
        public CMSContentType ContentType {
            get {
                return this.contentTypeField;
            }
            set {
                this.contentTypeField = value;
            }
        }
        
        public long LibraryID {
            get {
                return this.libraryIDField;
            }
            set {
                this.libraryIDField = value;
            }
        }
        
        public long LibraryParentID {
            get {
                return this.libraryParentIDField;
            }
            set {
                this.libraryParentIDField = value;
            }
        }
        
        public int LibraryTypeID {
            get {
                return this.libraryTypeIDField;
            }
            set {
                this.libraryTypeIDField = value;
            }
        }
        
        public string LibraryFileName {
            get {
                return this.libraryFileNameField;
            }
            set {
                this.libraryFileNameField = value;
            }
        }
        
        public string LibraryThumbnail {
            get {
                return this.libraryThumbnailField;
            }
            set {
                this.libraryThumbnailField = value;
            }
        }
        
        public string LibraryTitle {
            get {
                return this.libraryTitleField;
            }
            set {
                this.libraryTitleField = value;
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
        
        public string AssetVersion {
            get {
                return this.assetVersionField;
            }
            set {
                this.assetVersionField = value;
            }
        }
        
        public string Image {
            get {
                return this.imageField;
            }
            set {
                this.imageField = value;
            }
        }
        
        public string ImageThumbnail {
            get {
                return this.imageThumbnailField;
            }
            set {
                this.imageThumbnailField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public partial class AssetData {
        
        private string idField;
        
        private string versionField;
        
        private string mimeTypeField;
        
        private string mimeNameField;
        
        private string fileNameField;
        
        private string fileExtensionField;
        
        private string imageUrlField;
        
        private string iconField;
        
        private string statusField;
        
        private int languageField;
        
        private int typeField;
        
        private string pluginTypeField;
        
        private bool publishPdfActiveField;
        
        public string Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public string Version {
            get {
                return this.versionField;
            }
            set {
                this.versionField = value;
            }
        }
        
        public string MimeType {
            get {
                return this.mimeTypeField;
            }
            set {
                this.mimeTypeField = value;
            }
        }
        
        public string MimeName {
            get {
                return this.mimeNameField;
            }
            set {
                this.mimeNameField = value;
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
        
        public string FileExtension {
            get {
                return this.fileExtensionField;
            }
            set {
                this.fileExtensionField = value;
            }
        }
        
        public string ImageUrl {
            get {
                return this.imageUrlField;
            }
            set {
                this.imageUrlField = value;
            }
        }
        
        public string Icon {
            get {
                return this.iconField;
            }
            set {
                this.iconField = value;
            }
        }
        
        public string Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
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
        
        public int Type {
            get {
                return this.typeField;
            }
            set {
                this.typeField = value;
            }
        }
        
        public string PluginType {
            get {
                return this.pluginTypeField;
            }
            set {
                this.pluginTypeField = value;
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
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public partial class PermissionData {
        
        private bool canApproveField;
        
        private bool canAddField;
        
        private bool canEditField;
        
        private bool canDeleteField;
        
        private bool canRestoreField;
        
        private bool canAddToImageLibField;
        
        private bool canAddToFileLibField;
        
        private bool canOverwriteLibField;
        
        private bool canAddToHyperlinkLibField;
        
        private bool canAddToQuicklinkLibField;
        
        private bool canAddFoldersField;
        
        private bool canEditFoldersField;
        
        private bool canDeleteFoldersField;
        
        private bool canTraverseFoldersField;
        
        private bool canCreateTaskField;
        
        private bool canRedirectTaskField;
        
        private bool canDestructTaskField;
        
        private bool isReadOnlyField;
        
        private bool isCollectionsField;
        
        private bool isAdminField;
        
        private bool isLoggedInField;
        
        private bool isInMemberShipField;
        
        private bool isReadOnlyLibField;
        
        private object legacyDataField;
        
        private bool canHistoryField;
        
        private bool canPublishField;
        
        private bool canAddTaskField;
        
        private bool canBreakPendingField;
        
        private bool canViewField;
        
        private bool canEditSummaryField;
        
        private bool canSeePropertyField;
        
        private bool canPreviewField;
        
        private bool canDeclineField;
        
        private bool canEditSumitField;
        
        private bool canEditCollectionsField;
        
        private bool canDeleteTaskField;
        
        private bool canMetadataCompleteField;
        
        private bool canEditPropertiesField;
        
        private bool canEditApprovalsField;
        
        private bool canEditQLinksField;
        
        public bool CanApprove {
            get {
                return this.canApproveField;
            }
            set {
                this.canApproveField = value;
            }
        }
        
        public bool CanAdd {
            get {
                return this.canAddField;
            }
            set {
                this.canAddField = value;
            }
        }
        
        public bool CanEdit {
            get {
                return this.canEditField;
            }
            set {
                this.canEditField = value;
            }
        }
        
        public bool CanDelete {
            get {
                return this.canDeleteField;
            }
            set {
                this.canDeleteField = value;
            }
        }
        
        public bool CanRestore {
            get {
                return this.canRestoreField;
            }
            set {
                this.canRestoreField = value;
            }
        }
        
        public bool CanAddToImageLib {
            get {
                return this.canAddToImageLibField;
            }
            set {
                this.canAddToImageLibField = value;
            }
        }
        
        public bool CanAddToFileLib {
            get {
                return this.canAddToFileLibField;
            }
            set {
                this.canAddToFileLibField = value;
            }
        }
        
        public bool CanOverwriteLib {
            get {
                return this.canOverwriteLibField;
            }
            set {
                this.canOverwriteLibField = value;
            }
        }
        
        public bool CanAddToHyperlinkLib {
            get {
                return this.canAddToHyperlinkLibField;
            }
            set {
                this.canAddToHyperlinkLibField = value;
            }
        }
        
        public bool CanAddToQuicklinkLib {
            get {
                return this.canAddToQuicklinkLibField;
            }
            set {
                this.canAddToQuicklinkLibField = value;
            }
        }
        
        public bool CanAddFolders {
            get {
                return this.canAddFoldersField;
            }
            set {
                this.canAddFoldersField = value;
            }
        }
        
        public bool CanEditFolders {
            get {
                return this.canEditFoldersField;
            }
            set {
                this.canEditFoldersField = value;
            }
        }
        
        public bool CanDeleteFolders {
            get {
                return this.canDeleteFoldersField;
            }
            set {
                this.canDeleteFoldersField = value;
            }
        }
        
        public bool CanTraverseFolders {
            get {
                return this.canTraverseFoldersField;
            }
            set {
                this.canTraverseFoldersField = value;
            }
        }
        
        public bool CanCreateTask {
            get {
                return this.canCreateTaskField;
            }
            set {
                this.canCreateTaskField = value;
            }
        }
        
        public bool CanRedirectTask {
            get {
                return this.canRedirectTaskField;
            }
            set {
                this.canRedirectTaskField = value;
            }
        }
        
        public bool CanDestructTask {
            get {
                return this.canDestructTaskField;
            }
            set {
                this.canDestructTaskField = value;
            }
        }
        
        public bool IsReadOnly {
            get {
                return this.isReadOnlyField;
            }
            set {
                this.isReadOnlyField = value;
            }
        }
        
        public bool IsCollections {
            get {
                return this.isCollectionsField;
            }
            set {
                this.isCollectionsField = value;
            }
        }
        
        public bool IsAdmin {
            get {
                return this.isAdminField;
            }
            set {
                this.isAdminField = value;
            }
        }
        
        public bool IsLoggedIn {
            get {
                return this.isLoggedInField;
            }
            set {
                this.isLoggedInField = value;
            }
        }
        
        public bool IsInMemberShip {
            get {
                return this.isInMemberShipField;
            }
            set {
                this.isInMemberShipField = value;
            }
        }
        
        public bool IsReadOnlyLib {
            get {
                return this.isReadOnlyLibField;
            }
            set {
                this.isReadOnlyLibField = value;
            }
        }
        
        public object LegacyData {
            get {
                return this.legacyDataField;
            }
            set {
                this.legacyDataField = value;
            }
        }
        
        public bool CanHistory {
            get {
                return this.canHistoryField;
            }
            set {
                this.canHistoryField = value;
            }
        }
        
        public bool CanPublish {
            get {
                return this.canPublishField;
            }
            set {
                this.canPublishField = value;
            }
        }
        
        public bool CanAddTask {
            get {
                return this.canAddTaskField;
            }
            set {
                this.canAddTaskField = value;
            }
        }
        
        public bool CanBreakPending {
            get {
                return this.canBreakPendingField;
            }
            set {
                this.canBreakPendingField = value;
            }
        }
        
        public bool CanView {
            get {
                return this.canViewField;
            }
            set {
                this.canViewField = value;
            }
        }
        
        public bool CanEditSummary {
            get {
                return this.canEditSummaryField;
            }
            set {
                this.canEditSummaryField = value;
            }
        }
        
        public bool CanSeeProperty {
            get {
                return this.canSeePropertyField;
            }
            set {
                this.canSeePropertyField = value;
            }
        }
        
        public bool CanPreview {
            get {
                return this.canPreviewField;
            }
            set {
                this.canPreviewField = value;
            }
        }
        
        public bool CanDecline {
            get {
                return this.canDeclineField;
            }
            set {
                this.canDeclineField = value;
            }
        }
        
        public bool CanEditSumit {
            get {
                return this.canEditSumitField;
            }
            set {
                this.canEditSumitField = value;
            }
        }
        
        public bool CanEditCollections {
            get {
                return this.canEditCollectionsField;
            }
            set {
                this.canEditCollectionsField = value;
            }
        }
        
        public bool CanDeleteTask {
            get {
                return this.canDeleteTaskField;
            }
            set {
                this.canDeleteTaskField = value;
            }
        }
        
        public bool CanMetadataComplete {
            get {
                return this.canMetadataCompleteField;
            }
            set {
                this.canMetadataCompleteField = value;
            }
        }
        
        public bool CanEditProperties {
            get {
                return this.canEditPropertiesField;
            }
            set {
                this.canEditPropertiesField = value;
            }
        }
        
        public bool CanEditApprovals {
            get {
                return this.canEditApprovalsField;
            }
            set {
                this.canEditApprovalsField = value;
            }
        }
        
        public bool CanEditQLinks {
            get {
                return this.canEditQLinksField;
            }
            set {
                this.canEditQLinksField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public partial class ContentBase {
        
        private string titleField;
        
        private long idField;
        
        private int languageField;
        
        private string htmlField;
        
        private long folderIdField;
        
        private bool isPrivateField;
        
        private System.DateTime goLiveDateField;
        
        private System.DateTime startDateField;
        
        private string displayStartDateField;
        
        private System.DateTime endDateField;
        
        private string displayGoLiveDateField;
        
        private string displayEndDateField;
        
        private CMSEndDateAction endDateActionField;
        
        private string contentStatusField;
        
        private string xslt1Field;
        
        private string xslt2Field;
        
        private string xslt3Field;
        
        private string xslt4Field;
        
        private string xslt5Field;
        
        private int defaultXsltField;
        
        private string packageDisplayXsltField;
        
        private CMSContentType contentTypeField;
        
        private CMSContentSubtype contentSubTypeField;
        
        private System.DateTime dateCreatedField;
        
        private string displayDateCreatedField;
        
        private System.DateTime dateModifiedField;
        
        private string displayDateModifiedField;
        
        private string lastEditorFnameField;
        
        private string lastEditorLnameField;
        
        private long userIdField;
        
        private bool isInheritedField;
        
        private long inheritedFromField;
        
        private string templateLinkField;
        
        private string quickLinkField;
        
        private string hyperLinkField;
        
        private string teaserField;
        
        private ItemStatus statusField;
        
        private string commentField;
        
        private string languageDescriptionField;
        
        private AssetData assetInfoField;
        
        private string stagingDomainField;
        
        private string productionDomainField;
        
        private long xMLCollectionIDField;
        
        private string fieldListField;
        
        private string imageField;
        
        private string imageThumbnailField;
        
        private bool isPublishedField;
        
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        public long Id {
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
        
        public string Html {
            get {
                return this.htmlField;
            }
            set {
                this.htmlField = value;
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
        
        public bool IsPrivate {
            get {
                return this.isPrivateField;
            }
            set {
                this.isPrivateField = value;
            }
        }
        
        public System.DateTime GoLiveDate {
            get {
                return this.goLiveDateField;
            }
            set {
                this.goLiveDateField = value;
            }
        }
        
        public System.DateTime StartDate {
            get {
                return this.startDateField;
            }
            set {
                this.startDateField = value;
            }
        }
        
        public string DisplayStartDate {
            get {
                return this.displayStartDateField;
            }
            set {
                this.displayStartDateField = value;
            }
        }
        
        public System.DateTime EndDate {
            get {
                return this.endDateField;
            }
            set {
                this.endDateField = value;
            }
        }
        
        public string DisplayGoLiveDate {
            get {
                return this.displayGoLiveDateField;
            }
            set {
                this.displayGoLiveDateField = value;
            }
        }
        
        public string DisplayEndDate {
            get {
                return this.displayEndDateField;
            }
            set {
                this.displayEndDateField = value;
            }
        }
        
        public CMSEndDateAction EndDateAction {
            get {
                return this.endDateActionField;
            }
            set {
                this.endDateActionField = value;
            }
        }
        
        public string ContentStatus {
            get {
                return this.contentStatusField;
            }
            set {
                this.contentStatusField = value;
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
        
        public int DefaultXslt {
            get {
                return this.defaultXsltField;
            }
            set {
                this.defaultXsltField = value;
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
        
        public CMSContentType ContentType {
            get {
                return this.contentTypeField;
            }
            set {
                this.contentTypeField = value;
            }
        }
        
        public CMSContentSubtype ContentSubType {
            get {
                return this.contentSubTypeField;
            }
            set {
                this.contentSubTypeField = value;
            }
        }
        
        public System.DateTime DateCreated {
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
        
        public System.DateTime DateModified {
            get {
                return this.dateModifiedField;
            }
            set {
                this.dateModifiedField = value;
            }
        }
        
        public string DisplayDateModified {
            get {
                return this.displayDateModifiedField;
            }
            set {
                this.displayDateModifiedField = value;
            }
        }
        
        public string LastEditorFname {
            get {
                return this.lastEditorFnameField;
            }
            set {
                this.lastEditorFnameField = value;
            }
        }
        
        public string LastEditorLname {
            get {
                return this.lastEditorLnameField;
            }
            set {
                this.lastEditorLnameField = value;
            }
        }
        
        public long UserId {
            get {
                return this.userIdField;
            }
            set {
                this.userIdField = value;
            }
        }
        
        public bool IsInherited {
            get {
                return this.isInheritedField;
            }
            set {
                this.isInheritedField = value;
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
        
        public string TemplateLink {
            get {
                return this.templateLinkField;
            }
            set {
                this.templateLinkField = value;
            }
        }
        
        public string QuickLink {
            get {
                return this.quickLinkField;
            }
            set {
                this.quickLinkField = value;
            }
        }
        
        public string HyperLink {
            get {
                return this.hyperLinkField;
            }
            set {
                this.hyperLinkField = value;
            }
        }
        
        public string Teaser {
            get {
                return this.teaserField;
            }
            set {
                this.teaserField = value;
            }
        }
        
        public ItemStatus Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
            }
        }
        
        public string Comment {
            get {
                return this.commentField;
            }
            set {
                this.commentField = value;
            }
        }
        
        public string LanguageDescription {
            get {
                return this.languageDescriptionField;
            }
            set {
                this.languageDescriptionField = value;
            }
        }
        
        public AssetData AssetInfo {
            get {
                return this.assetInfoField;
            }
            set {
                this.assetInfoField = value;
            }
        }
        
        public string StagingDomain {
            get {
                return this.stagingDomainField;
            }
            set {
                this.stagingDomainField = value;
            }
        }
        
        public string ProductionDomain {
            get {
                return this.productionDomainField;
            }
            set {
                this.productionDomainField = value;
            }
        }
        
        public long XMLCollectionID {
            get {
                return this.xMLCollectionIDField;
            }
            set {
                this.xMLCollectionIDField = value;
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
        
        public string Image {
            get {
                return this.imageField;
            }
            set {
                this.imageField = value;
            }
        }
        
        public string ImageThumbnail {
            get {
                return this.imageThumbnailField;
            }
            set {
                this.imageThumbnailField = value;
            }
        }
        
        public bool IsPublished {
            get {
                return this.isPublishedField;
            }
            set {
                this.isPublishedField = value;
            }
        }
    }

    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    public partial class ShowContentBlock {
        
        private string titleField;
        
        private long contentIDField;
        
        private int contentLanguageField;
        
        private string htmlField;
        
        private string folderIDField;
        
        private bool privateContentField;
        
        private System.DateTime goLiveDateField;
        
        private string displayGoLiveDateField;
        
        private System.DateTime endDateField;
        
        private string displayEndDateField;
        
        private CMSEndDateAction endDateActionField;
        
        private string contentStatusField;
        
        private string xslt1Field;
        
        private string xslt2Field;
        
        private string xslt3Field;
        
        private string xslt4Field;
        
        private string xslt5Field;
        
        private int defaultXsltField;
        
        private string packageDisplayXsltField;
        
        private CMSContentType contentTypeField;
        
        private long templateIDField;
        
        private string fieldListField;
        
        private string imageField;
        
        private string imageThumbnailField;
        
        private AssetData assetDataField;
        
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
            }
        }
        
        public long ContentID {
            get {
                return this.contentIDField;
            }
            set {
                this.contentIDField = value;
            }
        }
        
        public int ContentLanguage {
            get {
                return this.contentLanguageField;
            }
            set {
                this.contentLanguageField = value;
            }
        }
        
        public string Html {
            get {
                return this.htmlField;
            }
            set {
                this.htmlField = value;
            }
        }
        
        public string FolderID {
            get {
                return this.folderIDField;
            }
            set {
                this.folderIDField = value;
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
        
        public System.DateTime GoLiveDate {
            get {
                return this.goLiveDateField;
            }
            set {
                this.goLiveDateField = value;
            }
        }
        
        public string DisplayGoLiveDate {
            get {
                return this.displayGoLiveDateField;
            }
            set {
                this.displayGoLiveDateField = value;
            }
        }
        
        public System.DateTime EndDate {
            get {
                return this.endDateField;
            }
            set {
                this.endDateField = value;
            }
        }
        
        public string DisplayEndDate {
            get {
                return this.displayEndDateField;
            }
            set {
                this.displayEndDateField = value;
            }
        }
        
        public CMSEndDateAction EndDateAction {
            get {
                return this.endDateActionField;
            }
            set {
                this.endDateActionField = value;
            }
        }
        
        public string ContentStatus {
            get {
                return this.contentStatusField;
            }
            set {
                this.contentStatusField = value;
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
        
        public int DefaultXslt {
            get {
                return this.defaultXsltField;
            }
            set {
                this.defaultXsltField = value;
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
        
        public CMSContentType ContentType {
            get {
                return this.contentTypeField;
            }
            set {
                this.contentTypeField = value;
            }
        }
        
        public long TemplateID {
            get {
                return this.templateIDField;
            }
            set {
                this.templateIDField = value;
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
        
        public string Image {
            get {
                return this.imageField;
            }
            set {
                this.imageField = value;
            }
        }
        
        public string ImageThumbnail {
            get {
                return this.imageThumbnailField;
            }
            set {
                this.imageThumbnailField = value;
            }
        }
        
        public AssetData AssetData {
            get {
                return this.assetDataField;
            }
            set {
                this.assetDataField = value;
            }
        }
    }
}
