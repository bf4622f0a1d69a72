namespace Jallavik.WindowsServices.Core.Search {
    using System.Diagnostics;
    using System.Xml.Serialization;
    



    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class AssetData {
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
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ContentData))]
    public class ContentBaseData {
        private long idField;

        private int languageIdField;

        private string titleField;

        private string teaserField;

        private string htmlField;

        private string quicklinkField;

        private string imageField;

        private string imageThumbnailField;

        private bool isPrivateField;

        private int typeField;

        private AssetData assetDataField;

        public long Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }

        public int LanguageId {
            get {
                return this.languageIdField;
            }
            set {
                this.languageIdField = value;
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

        public string Teaser {
            get {
                return this.teaserField;
            }
            set {
                this.teaserField = value;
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

        public string Quicklink {
            get {
                return this.quicklinkField;
            }
            set {
                this.quicklinkField = value;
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

        public bool IsPrivate {
            get {
                return this.isPrivateField;
            }
            set {
                this.isPrivateField = value;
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

        public AssetData AssetData {
            get {
                return this.assetDataField;
            }
            set {
                this.assetDataField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class ContentData : ContentBaseData {
        private PermissionData permissionsField;

        private string editorFirstNameField;

        private string editorLastNameField;

        private string commentField;

        private string lastEditDateField;

        private string displayLastEditDateField;

        private System.DateTime dateCreatedField;

        private string displayDateCreatedField;

        private long userIdField;

        private long folderIdField;

        private bool isInheritedField;

        private long inheritedFromField;

        private string statusField;

        private string goLiveField;

        private string displayGoLiveField;

        private long manualAliasIdField;

        private string manualAliasField;

        private int approvalMethodField;

        private bool isPublishedField;

        private bool isSearchableField;

        private bool isXmlInheritedField;

        private long xmlInheritedFromField;

        private ContentMetaData[] metaDataField;

        private object legacyDataField;

        private string displayEndDateField;

        private string endDateField;

        private int endDateActionField;

        private XmlConfigData xmlConfigurationField;

        private bool isMetaCompleteField;

        private string styleSheetField;

        private string languageDescriptionField;

        private string approverField;

        private string textField;

        private string pathField;

        private int contTypeField;

        private int updatesField;

        private string folderNameField;

        private string mediaTextField;

        private long historyIdField;

        private string hyperLinkField;

        private TemplateData templateConfigurationField;

        private long flagDefIdField;

        public PermissionData Permissions {
            get {
                return this.permissionsField;
            }
            set {
                this.permissionsField = value;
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

        public string Comment {
            get {
                return this.commentField;
            }
            set {
                this.commentField = value;
            }
        }

        public string LastEditDate {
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

        public long UserId {
            get {
                return this.userIdField;
            }
            set {
                this.userIdField = value;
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

        public string Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
            }
        }

        public string GoLive {
            get {
                return this.goLiveField;
            }
            set {
                this.goLiveField = value;
            }
        }

        public string DisplayGoLive {
            get {
                return this.displayGoLiveField;
            }
            set {
                this.displayGoLiveField = value;
            }
        }

        public long ManualAliasId {
            get {
                return this.manualAliasIdField;
            }
            set {
                this.manualAliasIdField = value;
            }
        }

        public string ManualAlias {
            get {
                return this.manualAliasField;
            }
            set {
                this.manualAliasField = value;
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

        public bool IsPublished {
            get {
                return this.isPublishedField;
            }
            set {
                this.isPublishedField = value;
            }
        }

        public bool IsSearchable {
            get {
                return this.isSearchableField;
            }
            set {
                this.isSearchableField = value;
            }
        }

        public bool IsXmlInherited {
            get {
                return this.isXmlInheritedField;
            }
            set {
                this.isXmlInheritedField = value;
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

        public ContentMetaData[] MetaData {
            get {
                return this.metaDataField;
            }
            set {
                this.metaDataField = value;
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

        public string DisplayEndDate {
            get {
                return this.displayEndDateField;
            }
            set {
                this.displayEndDateField = value;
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

        public int EndDateAction {
            get {
                return this.endDateActionField;
            }
            set {
                this.endDateActionField = value;
            }
        }

        public XmlConfigData XmlConfiguration {
            get {
                return this.xmlConfigurationField;
            }
            set {
                this.xmlConfigurationField = value;
            }
        }

        public bool IsMetaComplete {
            get {
                return this.isMetaCompleteField;
            }
            set {
                this.isMetaCompleteField = value;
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

        public string LanguageDescription {
            get {
                return this.languageDescriptionField;
            }
            set {
                this.languageDescriptionField = value;
            }
        }

        public string Approver {
            get {
                return this.approverField;
            }
            set {
                this.approverField = value;
            }
        }

        public string Text {
            get {
                return this.textField;
            }
            set {
                this.textField = value;
            }
        }

        public string Path {
            get {
                return this.pathField;
            }
            set {
                this.pathField = value;
            }
        }

        public int ContType {
            get {
                return this.contTypeField;
            }
            set {
                this.contTypeField = value;
            }
        }

        public int Updates {
            get {
                return this.updatesField;
            }
            set {
                this.updatesField = value;
            }
        }

        public string FolderName {
            get {
                return this.folderNameField;
            }
            set {
                this.folderNameField = value;
            }
        }

        public string MediaText {
            get {
                return this.mediaTextField;
            }
            set {
                this.mediaTextField = value;
            }
        }

        public long HistoryId {
            get {
                return this.historyIdField;
            }
            set {
                this.historyIdField = value;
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

        public TemplateData TemplateConfiguration {
            get {
                return this.templateConfigurationField;
            }
            set {
                this.templateConfigurationField = value;
            }
        }

        public long FlagDefId {
            get {
                return this.flagDefIdField;
            }
            set {
                this.flagDefIdField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class PermissionData {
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
}
