namespace Jallavik.WindowsServices.Core.ContentService
{
    using System;
    using System.CodeDom.Compiler;
    using System.Diagnostics;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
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
        
        /// <remarks/>
        public bool CanApprove {
            get {
                return this.canApproveField;
            }
            set {
                this.canApproveField = value;
            }
        }
        
        /// <remarks/>
        public bool CanAdd {
            get {
                return this.canAddField;
            }
            set {
                this.canAddField = value;
            }
        }
        
        /// <remarks/>
        public bool CanEdit {
            get {
                return this.canEditField;
            }
            set {
                this.canEditField = value;
            }
        }
        
        /// <remarks/>
        public bool CanDelete {
            get {
                return this.canDeleteField;
            }
            set {
                this.canDeleteField = value;
            }
        }
        
        /// <remarks/>
        public bool CanRestore {
            get {
                return this.canRestoreField;
            }
            set {
                this.canRestoreField = value;
            }
        }
        
        /// <remarks/>
        public bool CanAddToImageLib {
            get {
                return this.canAddToImageLibField;
            }
            set {
                this.canAddToImageLibField = value;
            }
        }
        
        /// <remarks/>
        public bool CanAddToFileLib {
            get {
                return this.canAddToFileLibField;
            }
            set {
                this.canAddToFileLibField = value;
            }
        }
        
        /// <remarks/>
        public bool CanOverwriteLib {
            get {
                return this.canOverwriteLibField;
            }
            set {
                this.canOverwriteLibField = value;
            }
        }
        
        /// <remarks/>
        public bool CanAddToHyperlinkLib {
            get {
                return this.canAddToHyperlinkLibField;
            }
            set {
                this.canAddToHyperlinkLibField = value;
            }
        }
        
        /// <remarks/>
        public bool CanAddToQuicklinkLib {
            get {
                return this.canAddToQuicklinkLibField;
            }
            set {
                this.canAddToQuicklinkLibField = value;
            }
        }
        
        /// <remarks/>
        public bool CanAddFolders {
            get {
                return this.canAddFoldersField;
            }
            set {
                this.canAddFoldersField = value;
            }
        }
        
        /// <remarks/>
        public bool CanEditFolders {
            get {
                return this.canEditFoldersField;
            }
            set {
                this.canEditFoldersField = value;
            }
        }
        
        /// <remarks/>
        public bool CanDeleteFolders {
            get {
                return this.canDeleteFoldersField;
            }
            set {
                this.canDeleteFoldersField = value;
            }
        }
        
        /// <remarks/>
        public bool CanTraverseFolders {
            get {
                return this.canTraverseFoldersField;
            }
            set {
                this.canTraverseFoldersField = value;
            }
        }
        
        /// <remarks/>
        public bool CanCreateTask {
            get {
                return this.canCreateTaskField;
            }
            set {
                this.canCreateTaskField = value;
            }
        }
        
        /// <remarks/>
        public bool CanRedirectTask {
            get {
                return this.canRedirectTaskField;
            }
            set {
                this.canRedirectTaskField = value;
            }
        }
        
        /// <remarks/>
        public bool CanDestructTask {
            get {
                return this.canDestructTaskField;
            }
            set {
                this.canDestructTaskField = value;
            }
        }
        
        /// <remarks/>
        public bool IsReadOnly {
            get {
                return this.isReadOnlyField;
            }
            set {
                this.isReadOnlyField = value;
            }
        }
        
        /// <remarks/>
        public bool IsCollections {
            get {
                return this.isCollectionsField;
            }
            set {
                this.isCollectionsField = value;
            }
        }
        
        /// <remarks/>
        public bool IsAdmin {
            get {
                return this.isAdminField;
            }
            set {
                this.isAdminField = value;
            }
        }
        
        /// <remarks/>
        public bool IsLoggedIn {
            get {
                return this.isLoggedInField;
            }
            set {
                this.isLoggedInField = value;
            }
        }
        
        /// <remarks/>
        public bool IsInMemberShip {
            get {
                return this.isInMemberShipField;
            }
            set {
                this.isInMemberShipField = value;
            }
        }
        
        /// <remarks/>
        public bool IsReadOnlyLib {
            get {
                return this.isReadOnlyLibField;
            }
            set {
                this.isReadOnlyLibField = value;
            }
        }
        
        /// <remarks/>
        public object LegacyData {
            get {
                return this.legacyDataField;
            }
            set {
                this.legacyDataField = value;
            }
        }
        
        /// <remarks/>
        public bool CanHistory {
            get {
                return this.canHistoryField;
            }
            set {
                this.canHistoryField = value;
            }
        }
        
        /// <remarks/>
        public bool CanPublish {
            get {
                return this.canPublishField;
            }
            set {
                this.canPublishField = value;
            }
        }
        
        /// <remarks/>
        public bool CanAddTask {
            get {
                return this.canAddTaskField;
            }
            set {
                this.canAddTaskField = value;
            }
        }
        
        /// <remarks/>
        public bool CanBreakPending {
            get {
                return this.canBreakPendingField;
            }
            set {
                this.canBreakPendingField = value;
            }
        }
        
        /// <remarks/>
        public bool CanView {
            get {
                return this.canViewField;
            }
            set {
                this.canViewField = value;
            }
        }
        
        /// <remarks/>
        public bool CanEditSummary {
            get {
                return this.canEditSummaryField;
            }
            set {
                this.canEditSummaryField = value;
            }
        }
        
        /// <remarks/>
        public bool CanSeeProperty {
            get {
                return this.canSeePropertyField;
            }
            set {
                this.canSeePropertyField = value;
            }
        }
        
        /// <remarks/>
        public bool CanPreview {
            get {
                return this.canPreviewField;
            }
            set {
                this.canPreviewField = value;
            }
        }
        
        /// <remarks/>
        public bool CanDecline {
            get {
                return this.canDeclineField;
            }
            set {
                this.canDeclineField = value;
            }
        }
        
        /// <remarks/>
        public bool CanEditSumit {
            get {
                return this.canEditSumitField;
            }
            set {
                this.canEditSumitField = value;
            }
        }
        
        /// <remarks/>
        public bool CanEditCollections {
            get {
                return this.canEditCollectionsField;
            }
            set {
                this.canEditCollectionsField = value;
            }
        }
        
        /// <remarks/>
        public bool CanDeleteTask {
            get {
                return this.canDeleteTaskField;
            }
            set {
                this.canDeleteTaskField = value;
            }
        }
        
        /// <remarks/>
        public bool CanMetadataComplete {
            get {
                return this.canMetadataCompleteField;
            }
            set {
                this.canMetadataCompleteField = value;
            }
        }
        
        /// <remarks/>
        public bool CanEditProperties {
            get {
                return this.canEditPropertiesField;
            }
            set {
                this.canEditPropertiesField = value;
            }
        }
        
        /// <remarks/>
        public bool CanEditApprovals {
            get {
                return this.canEditApprovalsField;
            }
            set {
                this.canEditApprovalsField = value;
            }
        }
        
        /// <remarks/>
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
