namespace Jallavik.Sync.SyncServices.localhost {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public partial class PermissionData : object, System.ComponentModel.INotifyPropertyChanged {
        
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

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public bool CanApprove {
            get {
                return this.canApproveField;
            }
            set {
                this.canApproveField = value;
                this.RaisePropertyChanged("CanApprove");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public bool CanAdd {
            get {
                return this.canAddField;
            }
            set {
                this.canAddField = value;
                this.RaisePropertyChanged("CanAdd");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public bool CanEdit {
            get {
                return this.canEditField;
            }
            set {
                this.canEditField = value;
                this.RaisePropertyChanged("CanEdit");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public bool CanDelete {
            get {
                return this.canDeleteField;
            }
            set {
                this.canDeleteField = value;
                this.RaisePropertyChanged("CanDelete");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public bool CanRestore {
            get {
                return this.canRestoreField;
            }
            set {
                this.canRestoreField = value;
                this.RaisePropertyChanged("CanRestore");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public bool CanAddToImageLib {
            get {
                return this.canAddToImageLibField;
            }
            set {
                this.canAddToImageLibField = value;
                this.RaisePropertyChanged("CanAddToImageLib");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public bool CanAddToFileLib {
            get {
                return this.canAddToFileLibField;
            }
            set {
                this.canAddToFileLibField = value;
                this.RaisePropertyChanged("CanAddToFileLib");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public bool CanOverwriteLib {
            get {
                return this.canOverwriteLibField;
            }
            set {
                this.canOverwriteLibField = value;
                this.RaisePropertyChanged("CanOverwriteLib");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public bool CanAddToHyperlinkLib {
            get {
                return this.canAddToHyperlinkLibField;
            }
            set {
                this.canAddToHyperlinkLibField = value;
                this.RaisePropertyChanged("CanAddToHyperlinkLib");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public bool CanAddToQuicklinkLib {
            get {
                return this.canAddToQuicklinkLibField;
            }
            set {
                this.canAddToQuicklinkLibField = value;
                this.RaisePropertyChanged("CanAddToQuicklinkLib");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public bool CanAddFolders {
            get {
                return this.canAddFoldersField;
            }
            set {
                this.canAddFoldersField = value;
                this.RaisePropertyChanged("CanAddFolders");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public bool CanEditFolders {
            get {
                return this.canEditFoldersField;
            }
            set {
                this.canEditFoldersField = value;
                this.RaisePropertyChanged("CanEditFolders");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public bool CanDeleteFolders {
            get {
                return this.canDeleteFoldersField;
            }
            set {
                this.canDeleteFoldersField = value;
                this.RaisePropertyChanged("CanDeleteFolders");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public bool CanTraverseFolders {
            get {
                return this.canTraverseFoldersField;
            }
            set {
                this.canTraverseFoldersField = value;
                this.RaisePropertyChanged("CanTraverseFolders");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public bool CanCreateTask {
            get {
                return this.canCreateTaskField;
            }
            set {
                this.canCreateTaskField = value;
                this.RaisePropertyChanged("CanCreateTask");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public bool CanRedirectTask {
            get {
                return this.canRedirectTaskField;
            }
            set {
                this.canRedirectTaskField = value;
                this.RaisePropertyChanged("CanRedirectTask");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public bool CanDestructTask {
            get {
                return this.canDestructTaskField;
            }
            set {
                this.canDestructTaskField = value;
                this.RaisePropertyChanged("CanDestructTask");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public bool IsReadOnly {
            get {
                return this.isReadOnlyField;
            }
            set {
                this.isReadOnlyField = value;
                this.RaisePropertyChanged("IsReadOnly");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public bool IsCollections {
            get {
                return this.isCollectionsField;
            }
            set {
                this.isCollectionsField = value;
                this.RaisePropertyChanged("IsCollections");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public bool IsAdmin {
            get {
                return this.isAdminField;
            }
            set {
                this.isAdminField = value;
                this.RaisePropertyChanged("IsAdmin");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public bool IsLoggedIn {
            get {
                return this.isLoggedInField;
            }
            set {
                this.isLoggedInField = value;
                this.RaisePropertyChanged("IsLoggedIn");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=21)]
        public bool IsInMemberShip {
            get {
                return this.isInMemberShipField;
            }
            set {
                this.isInMemberShipField = value;
                this.RaisePropertyChanged("IsInMemberShip");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=22)]
        public bool IsReadOnlyLib {
            get {
                return this.isReadOnlyLibField;
            }
            set {
                this.isReadOnlyLibField = value;
                this.RaisePropertyChanged("IsReadOnlyLib");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=23)]
        public object LegacyData {
            get {
                return this.legacyDataField;
            }
            set {
                this.legacyDataField = value;
                this.RaisePropertyChanged("LegacyData");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=24)]
        public bool CanHistory {
            get {
                return this.canHistoryField;
            }
            set {
                this.canHistoryField = value;
                this.RaisePropertyChanged("CanHistory");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=25)]
        public bool CanPublish {
            get {
                return this.canPublishField;
            }
            set {
                this.canPublishField = value;
                this.RaisePropertyChanged("CanPublish");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=26)]
        public bool CanAddTask {
            get {
                return this.canAddTaskField;
            }
            set {
                this.canAddTaskField = value;
                this.RaisePropertyChanged("CanAddTask");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=27)]
        public bool CanBreakPending {
            get {
                return this.canBreakPendingField;
            }
            set {
                this.canBreakPendingField = value;
                this.RaisePropertyChanged("CanBreakPending");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=28)]
        public bool CanView {
            get {
                return this.canViewField;
            }
            set {
                this.canViewField = value;
                this.RaisePropertyChanged("CanView");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=29)]
        public bool CanEditSummary {
            get {
                return this.canEditSummaryField;
            }
            set {
                this.canEditSummaryField = value;
                this.RaisePropertyChanged("CanEditSummary");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=30)]
        public bool CanSeeProperty {
            get {
                return this.canSeePropertyField;
            }
            set {
                this.canSeePropertyField = value;
                this.RaisePropertyChanged("CanSeeProperty");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=31)]
        public bool CanPreview {
            get {
                return this.canPreviewField;
            }
            set {
                this.canPreviewField = value;
                this.RaisePropertyChanged("CanPreview");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=32)]
        public bool CanDecline {
            get {
                return this.canDeclineField;
            }
            set {
                this.canDeclineField = value;
                this.RaisePropertyChanged("CanDecline");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=33)]
        public bool CanEditSumit {
            get {
                return this.canEditSumitField;
            }
            set {
                this.canEditSumitField = value;
                this.RaisePropertyChanged("CanEditSumit");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=34)]
        public bool CanEditCollections {
            get {
                return this.canEditCollectionsField;
            }
            set {
                this.canEditCollectionsField = value;
                this.RaisePropertyChanged("CanEditCollections");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=35)]
        public bool CanDeleteTask {
            get {
                return this.canDeleteTaskField;
            }
            set {
                this.canDeleteTaskField = value;
                this.RaisePropertyChanged("CanDeleteTask");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=36)]
        public bool CanMetadataComplete {
            get {
                return this.canMetadataCompleteField;
            }
            set {
                this.canMetadataCompleteField = value;
                this.RaisePropertyChanged("CanMetadataComplete");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=37)]
        public bool CanEditProperties {
            get {
                return this.canEditPropertiesField;
            }
            set {
                this.canEditPropertiesField = value;
                this.RaisePropertyChanged("CanEditProperties");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=38)]
        public bool CanEditApprovals {
            get {
                return this.canEditApprovalsField;
            }
            set {
                this.canEditApprovalsField = value;
                this.RaisePropertyChanged("CanEditApprovals");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=39)]
        public bool CanEditQLinks {
            get {
                return this.canEditQLinksField;
            }
            set {
                this.canEditQLinksField = value;
                this.RaisePropertyChanged("CanEditQLinks");
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public partial class SearchContentItem : object, System.ComponentModel.INotifyPropertyChanged {
        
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

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public AssetData AssetInfo {
            get {
                return this.assetInfoField;
            }
            set {
                this.assetInfoField = value;
                this.RaisePropertyChanged("AssetInfo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public long ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
                this.RaisePropertyChanged("ID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string ContentText {
            get {
                return this.contentTextField;
            }
            set {
                this.contentTextField = value;
                this.RaisePropertyChanged("ContentText");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string ItemStatus {
            get {
                return this.itemStatusField;
            }
            set {
                this.itemStatusField = value;
                this.RaisePropertyChanged("ItemStatus");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public int LanguageID {
            get {
                return this.languageIDField;
            }
            set {
                this.languageIDField = value;
                this.RaisePropertyChanged("LanguageID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
                this.RaisePropertyChanged("Title");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public System.DateTime DateCreated {
            get {
                return this.dateCreatedField;
            }
            set {
                this.dateCreatedField = value;
                this.RaisePropertyChanged("DateCreated");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string DisplayDateCreated {
            get {
                return this.displayDateCreatedField;
            }
            set {
                this.displayDateCreatedField = value;
                this.RaisePropertyChanged("DisplayDateCreated");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public string LastEditorLname {
            get {
                return this.lastEditorLnameField;
            }
            set {
                this.lastEditorLnameField = value;
                this.RaisePropertyChanged("LastEditorLname");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string LastEditorFname {
            get {
                return this.lastEditorFnameField;
            }
            set {
                this.lastEditorFnameField = value;
                this.RaisePropertyChanged("LastEditorFname");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public System.DateTime DateModified {
            get {
                return this.dateModifiedField;
            }
            set {
                this.dateModifiedField = value;
                this.RaisePropertyChanged("DateModified");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string DisplayDateModified {
            get {
                return this.displayDateModifiedField;
            }
            set {
                this.displayDateModifiedField = value;
                this.RaisePropertyChanged("DisplayDateModified");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public string TemplateFileName {
            get {
                return this.templateFileNameField;
            }
            set {
                this.templateFileNameField = value;
                this.RaisePropertyChanged("TemplateFileName");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string QuickLink {
            get {
                return this.quickLinkField;
            }
            set {
                this.quickLinkField = value;
                this.RaisePropertyChanged("QuickLink");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public string Teaser {
            get {
                return this.teaserField;
            }
            set {
                this.teaserField = value;
                this.RaisePropertyChanged("Teaser");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public long FolderID {
            get {
                return this.folderIDField;
            }
            set {
                this.folderIDField = value;
                this.RaisePropertyChanged("FolderID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public string FolderPath {
            get {
                return this.folderPathField;
            }
            set {
                this.folderPathField = value;
                this.RaisePropertyChanged("FolderPath");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public string GoLiveDate {
            get {
                return this.goLiveDateField;
            }
            set {
                this.goLiveDateField = value;
                this.RaisePropertyChanged("GoLiveDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public string EndDate {
            get {
                return this.endDateField;
            }
            set {
                this.endDateField = value;
                this.RaisePropertyChanged("EndDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public string Size {
            get {
                return this.sizeField;
            }
            set {
                this.sizeField = value;
                this.RaisePropertyChanged("Size");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public string Rank {
            get {
                return this.rankField;
            }
            set {
                this.rankField = value;
                this.RaisePropertyChanged("Rank");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=21)]
        public bool PrivateContent {
            get {
                return this.privateContentField;
            }
            set {
                this.privateContentField = value;
                this.RaisePropertyChanged("PrivateContent");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=22)]
        public CMSContentType ContentType {
            get {
                return this.contentTypeField;
            }
            set {
                this.contentTypeField = value;
                this.RaisePropertyChanged("ContentType");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=23)]
        public long LibraryID {
            get {
                return this.libraryIDField;
            }
            set {
                this.libraryIDField = value;
                this.RaisePropertyChanged("LibraryID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=24)]
        public long LibraryParentID {
            get {
                return this.libraryParentIDField;
            }
            set {
                this.libraryParentIDField = value;
                this.RaisePropertyChanged("LibraryParentID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=25)]
        public int LibraryTypeID {
            get {
                return this.libraryTypeIDField;
            }
            set {
                this.libraryTypeIDField = value;
                this.RaisePropertyChanged("LibraryTypeID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=26)]
        public string LibraryFileName {
            get {
                return this.libraryFileNameField;
            }
            set {
                this.libraryFileNameField = value;
                this.RaisePropertyChanged("LibraryFileName");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=27)]
        public string LibraryThumbnail {
            get {
                return this.libraryThumbnailField;
            }
            set {
                this.libraryThumbnailField = value;
                this.RaisePropertyChanged("LibraryThumbnail");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=28)]
        public string LibraryTitle {
            get {
                return this.libraryTitleField;
            }
            set {
                this.libraryTitleField = value;
                this.RaisePropertyChanged("LibraryTitle");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=29)]
        public PermissionData Permissions {
            get {
                return this.permissionsField;
            }
            set {
                this.permissionsField = value;
                this.RaisePropertyChanged("Permissions");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=30)]
        public string AssetVersion {
            get {
                return this.assetVersionField;
            }
            set {
                this.assetVersionField = value;
                this.RaisePropertyChanged("AssetVersion");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=31)]
        public string Image {
            get {
                return this.imageField;
            }
            set {
                this.imageField = value;
                this.RaisePropertyChanged("Image");
            }
        }

        [System.Xml.Serialization.XmlElementAttribute(Order=32)]
        public string ImageThumbnail {
            get {
                return this.imageThumbnailField;
            }
            set {
                this.imageThumbnailField = value;
                this.RaisePropertyChanged("ImageThumbnail");
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public partial class AssetData : object, System.ComponentModel.INotifyPropertyChanged {
        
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

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
                this.RaisePropertyChanged("Id");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Version {
            get {
                return this.versionField;
            }
            set {
                this.versionField = value;
                this.RaisePropertyChanged("Version");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string MimeType {
            get {
                return this.mimeTypeField;
            }
            set {
                this.mimeTypeField = value;
                this.RaisePropertyChanged("MimeType");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string MimeName {
            get {
                return this.mimeNameField;
            }
            set {
                this.mimeNameField = value;
                this.RaisePropertyChanged("MimeName");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string FileName {
            get {
                return this.fileNameField;
            }
            set {
                this.fileNameField = value;
                this.RaisePropertyChanged("FileName");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string FileExtension {
            get {
                return this.fileExtensionField;
            }
            set {
                this.fileExtensionField = value;
                this.RaisePropertyChanged("FileExtension");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string ImageUrl {
            get {
                return this.imageUrlField;
            }
            set {
                this.imageUrlField = value;
                this.RaisePropertyChanged("ImageUrl");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string Icon {
            get {
                return this.iconField;
            }
            set {
                this.iconField = value;
                this.RaisePropertyChanged("Icon");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public string Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
                this.RaisePropertyChanged("Status");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public int Language {
            get {
                return this.languageField;
            }
            set {
                this.languageField = value;
                this.RaisePropertyChanged("Language");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public int Type {
            get {
                return this.typeField;
            }
            set {
                this.typeField = value;
                this.RaisePropertyChanged("Type");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string PluginType {
            get {
                return this.pluginTypeField;
            }
            set {
                this.pluginTypeField = value;
                this.RaisePropertyChanged("PluginType");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public bool PublishPdfActive {
            get {
                return this.publishPdfActiveField;
            }
            set {
                this.publishPdfActiveField = value;
                this.RaisePropertyChanged("PublishPdfActive");
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public partial class AnalyticsData : object, System.ComponentModel.INotifyPropertyChanged {
        
        private int contentViewCountField;
        
        private decimal contentRatingAverageField;
        
        private int contentRatingCountField;

        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int ContentViewCount {
            get {
                return this.contentViewCountField;
            }
            set {
                this.contentViewCountField = value;
                this.RaisePropertyChanged("ContentViewCount");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public decimal ContentRatingAverage {
            get {
                return this.contentRatingAverageField;
            }
            set {
                this.contentRatingAverageField = value;
                this.RaisePropertyChanged("ContentRatingAverage");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int ContentRatingCount {
            get {
                return this.contentRatingCountField;
            }
            set {
                this.contentRatingCountField = value;
                this.RaisePropertyChanged("ContentRatingCount");
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
