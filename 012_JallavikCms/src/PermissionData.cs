namespace Jallavik.Cms
{
    using System;

    using Microsoft.Practices.EnterpriseLibrary.Validation;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;

    /// <summary>
    /// A flat set of capability flags, all false by default, so a new instance grants nothing until
    /// each flag is set.
    /// </summary>
    [Serializable()]
    public class PermissionData : CmsData<PermissionData>
    {
        #region Member Variables

        bool m_bAdd = false;
        bool m_bEdit = false;
        bool m_bDelete = false;
        bool m_bRestore = false;
        bool m_bReadOnly = false;

        bool m_bAddToImageLib = false;
        bool m_bAddToFileLib = false;
        bool m_bOverWriteLib = false;
        bool m_bReadOnlyLib = false;

        bool m_bAddToHyperLinkLib = false;
        bool m_bAddToQuickLinkLib = false;

        bool m_bAddFolders = false;
        bool m_bEditFolders = false;
        bool m_bDeleteFolders = false;
        bool m_bCollections = false;
        bool m_bTraverseFolders = false;
        bool m_bAdmin = false;
        bool m_bLoggedIn = false;
        bool m_bInMembership = false;
        bool m_bCreateTask = false;
        bool m_bRedirectTask = false;
        bool m_bDestructTask = false;
        /// <summary>
        /// Holds any object; it is not checked or used in this class, and LegacyData is only a
        /// pass-through.
        /// </summary>
        object m_objLegacyData = null;
        bool m_bHistory = false;
        bool m_bPublish = false;
        bool m_bAddTask = false;
        bool m_bBreakPending = false;
        bool m_bView = false;
        bool m_bSeeProperty = false;
        bool m_bEditProperty = false;
        bool m_bEditSummary = false;
        /// <summary>
        /// This field and m_bApprove... are separate; this field backs the preview property below.
        /// </summary>
        bool m_bPreviw = false;
        bool m_bApprove = false;
        bool m_bEditSubmitted = false;
        bool m_bEditCollections = false;
        bool m_bDecline = false;
        bool m_bMetadataComplete = false;
        bool m_bDeleteTasks = false;
        bool m_bEditApprovals = false;
        bool m_bEditQLinks = false;

        #endregion 

        #region Properties
        /// <summary>
        /// Returns true if user has approve capability.
        /// </summary>
        public bool CanApprove
        {
            get
            {
                return this.m_bApprove;
            }
            set
            {
                this.m_bApprove = value;
            }
        }
        /// <summary>
        /// Returns true if user has add capability.
        /// </summary>
        public bool CanAdd
        {
            get
            {
                return this.m_bAdd;
            }
            set
            {
                this.m_bAdd = value;
            }
        }
        /// <summary>
        /// Returns true if user has edit capability.
        /// </summary>
        public bool CanEdit
        {
            get
            {
                return this.m_bEdit;
            }
            set
            {
                this.m_bEdit = value;
            }
        }
        /// <summary>
        /// Returns true if user has delete capability.
        /// </summary>
        public bool CanDelete
        {
            get
            {
                return this.m_bDelete;
            }
            set
            {
                this.m_bDelete = value;
            }
        }
        /// <summary>
        /// Returns true if user has restore capability.
        /// </summary>
        public bool CanRestore
        {
            get
            {
                return this.m_bRestore;
            }
            set
            {
                this.m_bRestore = value;
            }
        }
        /// <summary>
        /// Returns true if user is only viewer.
        /// </summary>
        public bool IsReadOnly
        {
            get
            {
                return this.m_bReadOnly;
            }
            set
            {
                this.m_bReadOnly = value;
            }
        }
        /// <summary>
        /// Returns true if user has add image library capability.
        /// </summary>
        public bool CanAddToImageLib
        {
            get
            {
                return this.m_bAddToImageLib;
            }
            set
            {
                this.m_bAddToImageLib = value;
            }
        }
        /// <summary>
        /// Returns true if user has add file library capability.
        /// </summary>
        public bool CanAddToFileLib
        {
            get
            {
                return this.m_bAddToFileLib;
            }
            set
            {
                this.m_bAddToFileLib = value;
            }
        }
        /// <summary>
        /// Returns true if user has overwrite library capability.
        /// </summary>
        public bool CanOverwriteLib
        {
            get
            {
                return this.m_bOverWriteLib;
            }
            set
            {
                this.m_bOverWriteLib = value;
            }
        }
        /// <summary>
        /// Returns true if user has add hyperlink library capability.
        /// </summary>
        public bool CanAddToHyperlinkLib
        {
            get
            {
                return this.m_bAddToHyperLinkLib;
            }
            set
            {
                this.m_bAddToHyperLinkLib = value;
            }
        }
        /// <summary>
        /// Returns true if user has add quicklink library capability.
        /// </summary>
        public bool CanAddToQuicklinkLib
        {
            get
            {
                return this.m_bAddToQuickLinkLib;
            }
            set
            {
                this.m_bAddToQuickLinkLib = value;
            }
        }
        /// <summary>
        /// Returns true if user has add folders capability.
        /// </summary>
        public bool CanAddFolders
        {
            get
            {
                return this.m_bAddFolders;
            }
            set
            {
                this.m_bAddFolders = value;
            }
        }

        /// <summary>
        /// Reads and writes the edit-submitted flag.
        /// </summary>
        public bool CanEditSumit
        {
            get
            {
                return this.m_bEditSubmitted;
            }
            set
            {
                this.m_bEditSubmitted = value;
            }
        }

        /// <summary>
        /// Returns true if user has edit folder capability.
        /// </summary>
        public bool CanEditFolders
        {
            get
            {
                return this.m_bEditFolders;
            }
            set
            {
                this.m_bEditFolders = value;
            }
        }
        /// <summary>
        /// Returns true if user has delete folders capability.
        /// </summary>
        public bool CanDeleteFolders
        {
            get
            {
                return this.m_bDeleteFolders;
            }
            set
            {
                this.m_bDeleteFolders = value;
            }
        }

        /// <summary>
        /// Returns true when user has permission to 
        /// traverse current folder
        /// </summary>
        public bool CanTraverseFolders
        {
            // Traversal is its own flag; it is not derived from view or edit here.
            get { return this.m_bTraverseFolders; }
            set { this.m_bTraverseFolders = value; }
        }

        /// <summary>
        /// Returns true if user has create task capability.
        /// </summary>
        public bool CanCreateTask
        {
            get
            {
                return this.m_bCreateTask;
            }
            set
            {
                this.m_bCreateTask = value;
            }
        }
        /// <summary>
        /// Returns true if user has redirect task capability.
        /// </summary>
        public bool CanRedirectTask
        {
            get
            {
                return this.m_bRedirectTask;
            }
            set
            {
                this.m_bRedirectTask = value;
            }
        }
        /// <summary>
        /// Returns true if user has destruct task capability.
        /// </summary>
        public bool CanDestructTask
        {
            get
            {
                return this.m_bDestructTask;
            }
            set
            {
                this.m_bDestructTask = value;
            }
        }
        /// <summary>
        /// Returns true if user has collections capability.
        /// </summary>
        public bool IsCollections
        {
            get
            {
                return this.m_bCollections;
            }
            set
            {
                this.m_bCollections = value;
            }
        }
        /// <summary>
        /// Returns true if user has admin capability.
        /// </summary>
        public bool IsAdmin
        {
            get
            {
                return this.m_bAdmin;
            }
            set
            {
                this.m_bAdmin = value;
            }
        }
        /// <summary>
        /// Returns true if user is loggedIn.
        /// </summary>
        public bool IsLoggedIn
        {
            get
            {
                return this.m_bLoggedIn;
            }
            set
            {
                this.m_bLoggedIn = value;
            }
        }
        /// <summary>
        /// Returns true if user is in membership.
        /// </summary>
        public bool IsInMemberShip
        {
            get
            {
                return this.m_bInMembership;
            }
            set
            {
                this.m_bInMembership = value;
            }
        }
        /// <summary>
        /// Returns true when user is only viewer of the library
        /// </summary>
        public bool IsReadOnlyLib
        {
            get
            {
                return this.m_bReadOnlyLib;
            }
            set
            {
                this.m_bReadOnlyLib = value;
            }
        }
        /// <summary>
        /// This property is used internally to store object 
        /// like UserAssetData or MenuData based on the context.
        /// (In this way, Permission class will not need to rely on
        /// the content object or the menu object while calculating 
        /// permission for the current user. Instead Permission object can relay 
        /// on the core contracts.)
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
        /// Returns true if user has 'Display content History' capability.
        /// </summary>
        public bool CanHistory
        {
            get
            {
                return this.m_bHistory;
            }
            set
            {
                this.m_bHistory = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'Publish' capability.
        /// </summary>
        public bool CanPublish
        {
            get
            {
                return this.m_bPublish;
            }
            set
            {
                this.m_bPublish = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'Add' Task capability.
        /// </summary>
        public bool CanAddTask
        {
            get
            {
                return this.m_bAddTask;
            }
            set
            {
                this.m_bAddTask = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'Break Pending' capability.
        /// </summary>
        public bool CanBreakPending
        {
            get
            {
                return this.m_bBreakPending;
            }
            set
            {
                this.m_bBreakPending = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'View' capability.
        /// </summary>
        public bool CanView
        {
            get
            {
                return this.m_bView;
            }
            set
            {
                this.m_bView = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'Edit Summary' capability.
        /// </summary>
        public bool CanEditSummary
        {
            get
            {
                return this.m_bEditSummary;
            }
            set
            {
                this.m_bEditSummary = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'See Properties' capability.
        /// </summary>
        public bool CanSeeProperty
        {
            get
            {
                return this.m_bSeeProperty;
            }
            set
            {
                this.m_bSeeProperty = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'Preview' capability.
        /// </summary>
        public bool CanPreview
        {
            // This property reads and writes its own field, separate from CanView.
            get
            {
                return this.m_bPreviw;
            }
            set
            {
                this.m_bPreviw = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'Decline' capability.
        /// </summary>
        public bool CanDecline
        {
            get
            {
                return this.m_bDecline;
            }
            set
            {
                this.m_bDecline = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'EditCollections' capability.
        /// </summary>
        public bool CanEditCollections
        {
            get
            {
                return this.m_bEditCollections;
            }
            set
            {
                this.m_bEditCollections = value;
            }
        }

        /// <summary>
        /// Returns true if user has 'Delete Task' capability.
        /// </summary>
        public bool CanDeleteTask
        {
            get
            {
                return this.m_bDeleteTasks;
            }
            set
            {
                this.m_bDeleteTasks = value;
            }
        }

        /// <summary>
        /// Stored as its own flag and not tied to any other capability here.
        /// </summary>
        public bool CanMetadataComplete
        {
            get
            {
                return this.m_bMetadataComplete;
            }
            set
            {
                this.m_bMetadataComplete = value;
            }
        }
        /// <summary>
        /// Returns true if user has 'Edit Properties' capability.
        /// </summary>
        public bool CanEditProperties
        {
            get
            {
                return this.m_bEditProperty;
            }
            set
            {
                this.m_bEditProperty = value;
            }
        }

        /// <summary>
        /// When set to true internal code in content and library asset folder navigation screens
        /// adds Edit Approvals and Edit QuickLinks to the folder or asset add, edit, or delete capabilities.
        /// </summary>
        /// <returns>true if edit approvals is allowed</returns>
        public bool CanEditApprovals { get { return this.m_bEditApprovals; } set { this.m_bEditApprovals = value; } }
        /// <summary>
        /// When set to true internal code in content and library asset folder navigation screens
        /// adds Edit QuickLinks to the folder or asset add, edit, or delete capabilities.
        /// </summary>
        public bool CanEditQLinks { get { return this.m_bEditQLinks; } set { this.m_bEditQLinks = value; } }
        #endregion
    }
}
