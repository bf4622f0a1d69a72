namespace Jallavik.Sync.SyncServices.localhost {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public class ContentBase : object, System.ComponentModel.INotifyPropertyChanged {
        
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
        
        private AnalyticsData analyticsInfoField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
                this.RaisePropertyChanged("Title");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public long Id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
                this.RaisePropertyChanged("Id");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int Language {
            get {
                return this.languageField;
            }
            set {
                this.languageField = value;
                this.RaisePropertyChanged("Language");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string Html {
            get {
                return this.htmlField;
            }
            set {
                this.htmlField = value;
                this.RaisePropertyChanged("Html");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public long FolderId {
            get {
                return this.folderIdField;
            }
            set {
                this.folderIdField = value;
                this.RaisePropertyChanged("FolderId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public bool IsPrivate {
            get {
                return this.isPrivateField;
            }
            set {
                this.isPrivateField = value;
                this.RaisePropertyChanged("IsPrivate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public System.DateTime GoLiveDate {
            get {
                return this.goLiveDateField;
            }
            set {
                this.goLiveDateField = value;
                this.RaisePropertyChanged("GoLiveDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public System.DateTime StartDate {
            get {
                return this.startDateField;
            }
            set {
                this.startDateField = value;
                this.RaisePropertyChanged("StartDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public string DisplayStartDate {
            get {
                return this.displayStartDateField;
            }
            set {
                this.displayStartDateField = value;
                this.RaisePropertyChanged("DisplayStartDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public System.DateTime EndDate {
            get {
                return this.endDateField;
            }
            set {
                this.endDateField = value;
                this.RaisePropertyChanged("EndDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public string DisplayGoLiveDate {
            get {
                return this.displayGoLiveDateField;
            }
            set {
                this.displayGoLiveDateField = value;
                this.RaisePropertyChanged("DisplayGoLiveDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string DisplayEndDate {
            get {
                return this.displayEndDateField;
            }
            set {
                this.displayEndDateField = value;
                this.RaisePropertyChanged("DisplayEndDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public CMSEndDateAction EndDateAction {
            get {
                return this.endDateActionField;
            }
            set {
                this.endDateActionField = value;
                this.RaisePropertyChanged("EndDateAction");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string ContentStatus {
            get {
                return this.contentStatusField;
            }
            set {
                this.contentStatusField = value;
                this.RaisePropertyChanged("ContentStatus");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public string Xslt1 {
            get {
                return this.xslt1Field;
            }
            set {
                this.xslt1Field = value;
                this.RaisePropertyChanged("Xslt1");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public string Xslt2 {
            get {
                return this.xslt2Field;
            }
            set {
                this.xslt2Field = value;
                this.RaisePropertyChanged("Xslt2");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public string Xslt3 {
            get {
                return this.xslt3Field;
            }
            set {
                this.xslt3Field = value;
                this.RaisePropertyChanged("Xslt3");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public string Xslt4 {
            get {
                return this.xslt4Field;
            }
            set {
                this.xslt4Field = value;
                this.RaisePropertyChanged("Xslt4");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public string Xslt5 {
            get {
                return this.xslt5Field;
            }
            set {
                this.xslt5Field = value;
                this.RaisePropertyChanged("Xslt5");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public int DefaultXslt {
            get {
                return this.defaultXsltField;
            }
            set {
                this.defaultXsltField = value;
                this.RaisePropertyChanged("DefaultXslt");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public string PackageDisplayXslt {
            get {
                return this.packageDisplayXsltField;
            }
            set {
                this.packageDisplayXsltField = value;
                this.RaisePropertyChanged("PackageDisplayXslt");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=21)]
        public CMSContentType ContentType {
            get {
                return this.contentTypeField;
            }
            set {
                this.contentTypeField = value;
                this.RaisePropertyChanged("ContentType");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=22)]
        public CMSContentSubtype ContentSubType {
            get {
                return this.contentSubTypeField;
            }
            set {
                this.contentSubTypeField = value;
                this.RaisePropertyChanged("ContentSubType");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=23)]
        public System.DateTime DateCreated {
            get {
                return this.dateCreatedField;
            }
            set {
                this.dateCreatedField = value;
                this.RaisePropertyChanged("DateCreated");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=24)]
        public string DisplayDateCreated {
            get {
                return this.displayDateCreatedField;
            }
            set {
                this.displayDateCreatedField = value;
                this.RaisePropertyChanged("DisplayDateCreated");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=25)]
        public System.DateTime DateModified {
            get {
                return this.dateModifiedField;
            }
            set {
                this.dateModifiedField = value;
                this.RaisePropertyChanged("DateModified");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=26)]
        public string DisplayDateModified {
            get {
                return this.displayDateModifiedField;
            }
            set {
                this.displayDateModifiedField = value;
                this.RaisePropertyChanged("DisplayDateModified");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=27)]
        public string LastEditorFname {
            get {
                return this.lastEditorFnameField;
            }
            set {
                this.lastEditorFnameField = value;
                this.RaisePropertyChanged("LastEditorFname");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=28)]
        public string LastEditorLname {
            get {
                return this.lastEditorLnameField;
            }
            set {
                this.lastEditorLnameField = value;
                this.RaisePropertyChanged("LastEditorLname");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=29)]
        public long UserId {
            get {
                return this.userIdField;
            }
            set {
                this.userIdField = value;
                this.RaisePropertyChanged("UserId");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=30)]
        public bool IsInherited {
            get {
                return this.isInheritedField;
            }
            set {
                this.isInheritedField = value;
                this.RaisePropertyChanged("IsInherited");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=31)]
        public long InheritedFrom {
            get {
                return this.inheritedFromField;
            }
            set {
                this.inheritedFromField = value;
                this.RaisePropertyChanged("InheritedFrom");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=32)]
        public string TemplateLink {
            get {
                return this.templateLinkField;
            }
            set {
                this.templateLinkField = value;
                this.RaisePropertyChanged("TemplateLink");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=33)]
        public string QuickLink {
            get {
                return this.quickLinkField;
            }
            set {
                this.quickLinkField = value;
                this.RaisePropertyChanged("QuickLink");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=34)]
        public string HyperLink {
            get {
                return this.hyperLinkField;
            }
            set {
                this.hyperLinkField = value;
                this.RaisePropertyChanged("HyperLink");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=35)]
        public string Teaser {
            get {
                return this.teaserField;
            }
            set {
                this.teaserField = value;
                this.RaisePropertyChanged("Teaser");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=36)]
        public ItemStatus Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
                this.RaisePropertyChanged("Status");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=37)]
        public string Comment {
            get {
                return this.commentField;
            }
            set {
                this.commentField = value;
                this.RaisePropertyChanged("Comment");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=38)]
        public string LanguageDescription {
            get {
                return this.languageDescriptionField;
            }
            set {
                this.languageDescriptionField = value;
                this.RaisePropertyChanged("LanguageDescription");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=39)]
        public AssetData AssetInfo {
            get {
                return this.assetInfoField;
            }
            set {
                this.assetInfoField = value;
                this.RaisePropertyChanged("AssetInfo");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=40)]
        public string StagingDomain {
            get {
                return this.stagingDomainField;
            }
            set {
                this.stagingDomainField = value;
                this.RaisePropertyChanged("StagingDomain");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=41)]
        public string ProductionDomain {
            get {
                return this.productionDomainField;
            }
            set {
                this.productionDomainField = value;
                this.RaisePropertyChanged("ProductionDomain");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=42)]
        public long XMLCollectionID {
            get {
                return this.xMLCollectionIDField;
            }
            set {
                this.xMLCollectionIDField = value;
                this.RaisePropertyChanged("XMLCollectionID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=43)]
        public string FieldList {
            get {
                return this.fieldListField;
            }
            set {
                this.fieldListField = value;
                this.RaisePropertyChanged("FieldList");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=44)]
        public string Image {
            get {
                return this.imageField;
            }
            set {
                this.imageField = value;
                this.RaisePropertyChanged("Image");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=45)]
        public string ImageThumbnail {
            get {
                return this.imageThumbnailField;
            }
            set {
                this.imageThumbnailField = value;
                this.RaisePropertyChanged("ImageThumbnail");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=46)]
        public bool IsPublished {
            get {
                return this.isPublishedField;
            }
            set {
                this.isPublishedField = value;
                this.RaisePropertyChanged("IsPublished");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=47)]
        public AnalyticsData AnalyticsInfo {
            get {
                return this.analyticsInfoField;
            }
            set {
                this.analyticsInfoField = value;
                this.RaisePropertyChanged("AnalyticsInfo");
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
    public class ShowContentBlock : object, System.ComponentModel.INotifyPropertyChanged {
        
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
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
                this.RaisePropertyChanged("Title");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public long ContentID {
            get {
                return this.contentIDField;
            }
            set {
                this.contentIDField = value;
                this.RaisePropertyChanged("ContentID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public int ContentLanguage {
            get {
                return this.contentLanguageField;
            }
            set {
                this.contentLanguageField = value;
                this.RaisePropertyChanged("ContentLanguage");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public string Html {
            get {
                return this.htmlField;
            }
            set {
                this.htmlField = value;
                this.RaisePropertyChanged("Html");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string FolderID {
            get {
                return this.folderIDField;
            }
            set {
                this.folderIDField = value;
                this.RaisePropertyChanged("FolderID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public bool PrivateContent {
            get {
                return this.privateContentField;
            }
            set {
                this.privateContentField = value;
                this.RaisePropertyChanged("PrivateContent");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public System.DateTime GoLiveDate {
            get {
                return this.goLiveDateField;
            }
            set {
                this.goLiveDateField = value;
                this.RaisePropertyChanged("GoLiveDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string DisplayGoLiveDate {
            get {
                return this.displayGoLiveDateField;
            }
            set {
                this.displayGoLiveDateField = value;
                this.RaisePropertyChanged("DisplayGoLiveDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public System.DateTime EndDate {
            get {
                return this.endDateField;
            }
            set {
                this.endDateField = value;
                this.RaisePropertyChanged("EndDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string DisplayEndDate {
            get {
                return this.displayEndDateField;
            }
            set {
                this.displayEndDateField = value;
                this.RaisePropertyChanged("DisplayEndDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public CMSEndDateAction EndDateAction {
            get {
                return this.endDateActionField;
            }
            set {
                this.endDateActionField = value;
                this.RaisePropertyChanged("EndDateAction");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string ContentStatus {
            get {
                return this.contentStatusField;
            }
            set {
                this.contentStatusField = value;
                this.RaisePropertyChanged("ContentStatus");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public string Xslt1 {
            get {
                return this.xslt1Field;
            }
            set {
                this.xslt1Field = value;
                this.RaisePropertyChanged("Xslt1");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string Xslt2 {
            get {
                return this.xslt2Field;
            }
            set {
                this.xslt2Field = value;
                this.RaisePropertyChanged("Xslt2");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public string Xslt3 {
            get {
                return this.xslt3Field;
            }
            set {
                this.xslt3Field = value;
                this.RaisePropertyChanged("Xslt3");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public string Xslt4 {
            get {
                return this.xslt4Field;
            }
            set {
                this.xslt4Field = value;
                this.RaisePropertyChanged("Xslt4");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=16)]
        public string Xslt5 {
            get {
                return this.xslt5Field;
            }
            set {
                this.xslt5Field = value;
                this.RaisePropertyChanged("Xslt5");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=17)]
        public int DefaultXslt {
            get {
                return this.defaultXsltField;
            }
            set {
                this.defaultXsltField = value;
                this.RaisePropertyChanged("DefaultXslt");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=18)]
        public string PackageDisplayXslt {
            get {
                return this.packageDisplayXsltField;
            }
            set {
                this.packageDisplayXsltField = value;
                this.RaisePropertyChanged("PackageDisplayXslt");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=19)]
        public CMSContentType ContentType {
            get {
                return this.contentTypeField;
            }
            set {
                this.contentTypeField = value;
                this.RaisePropertyChanged("ContentType");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=20)]
        public long TemplateID {
            get {
                return this.templateIDField;
            }
            set {
                this.templateIDField = value;
                this.RaisePropertyChanged("TemplateID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=21)]
        public string FieldList {
            get {
                return this.fieldListField;
            }
            set {
                this.fieldListField = value;
                this.RaisePropertyChanged("FieldList");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=22)]
        public string Image {
            get {
                return this.imageField;
            }
            set {
                this.imageField = value;
                this.RaisePropertyChanged("Image");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=23)]
        public string ImageThumbnail {
            get {
                return this.imageThumbnailField;
            }
            set {
                this.imageThumbnailField = value;
                this.RaisePropertyChanged("ImageThumbnail");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=24)]
        public AssetData AssetData {
            get {
                return this.assetDataField;
            }
            set {
                this.assetDataField = value;
                this.RaisePropertyChanged("AssetData");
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
    public class CollectionItem : object, System.ComponentModel.INotifyPropertyChanged {
        
        private long idField;
        
        private string titleField;
        
        private string teaserField;
        
        private System.DateTime dateModifiedField;
        
        private string displayDateModifiedField;
        
        private string lastEditorLnameField;
        
        private string lastEditorFnameField;
        
        private string commentField;
        
        private System.DateTime startDateField;
        
        private string displayStartDateField;
        
        private System.DateTime endDateField;
        
        private string displayEndDateField;
        
        private string linksField;
        
        private string htmlField;
        
        private System.DateTime dateCreatedField;
        
        private string displayDateCreatedField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public long ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
                this.RaisePropertyChanged("ID");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string Title {
            get {
                return this.titleField;
            }
            set {
                this.titleField = value;
                this.RaisePropertyChanged("Title");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string Teaser {
            get {
                return this.teaserField;
            }
            set {
                this.teaserField = value;
                this.RaisePropertyChanged("Teaser");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public System.DateTime DateModified {
            get {
                return this.dateModifiedField;
            }
            set {
                this.dateModifiedField = value;
                this.RaisePropertyChanged("DateModified");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=4)]
        public string DisplayDateModified {
            get {
                return this.displayDateModifiedField;
            }
            set {
                this.displayDateModifiedField = value;
                this.RaisePropertyChanged("DisplayDateModified");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=5)]
        public string LastEditorLname {
            get {
                return this.lastEditorLnameField;
            }
            set {
                this.lastEditorLnameField = value;
                this.RaisePropertyChanged("LastEditorLname");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=6)]
        public string LastEditorFname {
            get {
                return this.lastEditorFnameField;
            }
            set {
                this.lastEditorFnameField = value;
                this.RaisePropertyChanged("LastEditorFname");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=7)]
        public string Comment {
            get {
                return this.commentField;
            }
            set {
                this.commentField = value;
                this.RaisePropertyChanged("Comment");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=8)]
        public System.DateTime StartDate {
            get {
                return this.startDateField;
            }
            set {
                this.startDateField = value;
                this.RaisePropertyChanged("StartDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=9)]
        public string DisplayStartDate {
            get {
                return this.displayStartDateField;
            }
            set {
                this.displayStartDateField = value;
                this.RaisePropertyChanged("DisplayStartDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=10)]
        public System.DateTime EndDate {
            get {
                return this.endDateField;
            }
            set {
                this.endDateField = value;
                this.RaisePropertyChanged("EndDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=11)]
        public string DisplayEndDate {
            get {
                return this.displayEndDateField;
            }
            set {
                this.displayEndDateField = value;
                this.RaisePropertyChanged("DisplayEndDate");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=12)]
        public string Links {
            get {
                return this.linksField;
            }
            set {
                this.linksField = value;
                this.RaisePropertyChanged("Links");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=13)]
        public string Html {
            get {
                return this.htmlField;
            }
            set {
                this.htmlField = value;
                this.RaisePropertyChanged("Html");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=14)]
        public System.DateTime DateCreated {
            get {
                return this.dateCreatedField;
            }
            set {
                this.dateCreatedField = value;
                this.RaisePropertyChanged("DateCreated");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=15)]
        public string DisplayDateCreated {
            get {
                return this.displayDateCreatedField;
            }
            set {
                this.displayDateCreatedField = value;
                this.RaisePropertyChanged("DisplayDateCreated");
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
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(TeaserResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ShowContentResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CollectionItemsResult))]
    public class Result : object, System.ComponentModel.INotifyPropertyChanged {
        
        private int errorCodeField;
        
        private string errorMessageField;
        
        private string infoMessageField;
        
        private int countField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public int ErrorCode {
            get {
                return this.errorCodeField;
            }
            set {
                this.errorCodeField = value;
                this.RaisePropertyChanged("ErrorCode");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string ErrorMessage {
            get {
                return this.errorMessageField;
            }
            set {
                this.errorMessageField = value;
                this.RaisePropertyChanged("ErrorMessage");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string InfoMessage {
            get {
                return this.infoMessageField;
            }
            set {
                this.infoMessageField = value;
                this.RaisePropertyChanged("InfoMessage");
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=3)]
        public int Count {
            get {
                return this.countField;
            }
            set {
                this.countField = value;
                this.RaisePropertyChanged("Count");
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
    public class TeaserResult : Result {
        
        private ContentBase[] itemField;
        
        [System.Xml.Serialization.XmlElementAttribute("Item", Order=0)]
        public ContentBase[] Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
                this.RaisePropertyChanged("Item");
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public class ShowContentResult : Result {
        
        private ShowContentBlock itemField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public ShowContentBlock Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
                this.RaisePropertyChanged("Item");
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public class CollectionItemsResult : Result {
        
        private CollectionItem[] itemField;
        
        [System.Xml.Serialization.XmlElementAttribute("Item", Order=0)]
        public CollectionItem[] Item {
            get {
                return this.itemField;
            }
            set {
                this.itemField = value;
                this.RaisePropertyChanged("Item");
            }
        }
    }
}
