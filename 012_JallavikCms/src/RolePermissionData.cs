using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    /// <summary>
    /// only valid for maintaining permissions for User Roles
    /// is only populated for user roles
    /// follows the convention of the CoreApi permissions
    /// </summary>
    [Serializable]
    public class RolePermissionData : CMSObject
    {
        /// <summary>
        /// permission user may copy calclndr module to a folder.
        /// </summary>
        protected bool m_bCanAdminCalendar = false;
        /// <summary>
        /// permission user may manage metadata type set in a folder.
        /// </summary>
        protected bool m_bCanAdminMetadata = false;
        /// <summary>
        /// permission user may manage users for the site
        /// </summary>
        protected bool m_bCanAdminUsers = false;
        /// <summary>
        /// permission user may manage xliff
        /// </summary>
        protected bool m_bCanAdminXliff = false;
        /// <summary>
        /// permission user may manage synchronization
        /// </summary>
        protected bool m_bCanAdminSync = false;
        /// <summary>
        /// permission user may manage a community group
        /// </summary>
        protected bool m_bCanAdminCommunityGroup = false;
        /// <summary>
        /// permission user may create a community group
        /// </summary>
        protected bool m_bCanCreateCommunityGroup = false;
        /// <summary>
        /// permission user may manage xml configurations in the folder.
        /// </summary>
        protected bool m_bCanAdminXml = false;
        /// <summary>
        /// permission user may manage collections and menus.
        /// </summary>
        protected bool m_bCanAdminCollectionMenu = false;
        /// <summary>
        /// permission user may create task content for assets.
        /// </summary>
        protected bool m_bCanCreateTask = false;
        /// <summary>
        /// permission user may delete task content for assets.
        /// </summary>
        protected bool m_bCanDeleteTask = false;
        /// <summary>
        /// permission user may redirect task content for assets.
        /// </summary>
        protected bool m_bCanRedirectTask = false;
        /// <summary>
        /// permission user may edit alias content for assets.
        /// </summary>
        protected bool m_bCanEditAlias = false;
        /// <summary>
        /// permission user may edit taxonomy rules.
        /// </summary>
        protected bool m_bCanEditRules = false;
        /// <summary>
        /// user id associated with these permissions
        /// </summary>
        protected bool m_nUserId = false;
        /// <summary>
        /// folder id associated with these permissions
        /// </summary>
        protected bool m_nFolderId = false;
        /// <summary>
        /// identifies taxonomy administration permission
        /// </summary>
        protected bool m_bTaxonomyAdmin = false;
        /// <summary>
        /// identifies message board administration permission
        /// </summary>
        protected bool m_bMessageBoardAdmin = false;
        /// <summary>
        /// identifies commerce administration permission
        /// </summary>
        protected bool m_bCommerceAdmin = false;
        /// <summary>
        /// identifies URL Aliasing administration permission
        /// </summary>
        protected bool m_bUrlAliasingAdmin = false;
        /// <summary>
        /// identifies analytics viewer administration permission
        /// </summary>
        protected bool m_bAnalyticsViewer = false;
        /// <summary>
        /// identifies community administration permission
        /// </summary>
        protected bool m_bCommunityAdmin = false;
        /// <summary>
        /// identifies search administration permission
        /// </summary>
        protected bool m_bSearchAdmin = false;
        /// <summary>
        /// identifies member administration permission
        /// </summary>
        protected bool m_bMemberAdmin = false;

        /// <summary>
        /// Plain boolean flags with a default of false, like every other flag here; they carry no
        /// summary of their own.
        /// </summary>
        protected bool m_bCanUseSync = false;
        protected bool m_bCanAdminTranslationState = false;

        /// <summary>
        /// The DxH connection admin and user flags are independent, and setting one never sets the
        /// other.
        /// </summary>
        protected bool m_bDxHConnectionAdmin= false;
        
        protected bool m_bDxHConnectionUser = false;

        /// <summary>
        /// identifies if the role can manage their own widgets or can manage all widgets.
        /// </summary>
        protected bool m_bWidgetSynchronizer = false;

        /// <summary>
        /// user defined attribute list
        /// </summary>
        private CustomAttributeList m_acaCustomAttributes = new CustomAttributeList();

        /// <summary>
        /// permission user may create task content for assets.
        /// </summary>
        public bool CanCreateTask
        {
            // Every permission property below reads or writes its backing field directly, with no
            // checks and no link between flags.
            get { return (this.m_bCanCreateTask); }
            set { this.m_bCanCreateTask = value; }
        }
        /// <summary>
        /// permission user may delete task content for assets.
        /// </summary>
        public bool CanDeleteTask
        {
            get { return (this.m_bCanDeleteTask); }
            set { this.m_bCanDeleteTask = value; }
        }
        /// <summary>
        /// permission user may redirect task content for assets.
        /// </summary>
        public bool CanRedirectTask
        {
            get { return (this.m_bCanRedirectTask); }
            set { this.m_bCanRedirectTask = value; }
        }
        /// <summary>
        /// permission user may edit alias content for assets.
        /// </summary>
        public bool CanEditAlias
        {
            get { return (this.m_bCanEditAlias); }
            set { this.m_bCanEditAlias = value; }
        }
        /// <summary>
        /// permission user may copy calclndr module to a folder.
        /// </summary>
        public bool CanAdminCalendar
        {
            get { return (this.m_bCanAdminCalendar); }
            set { this.m_bCanAdminCalendar = value; }
        }
        /// <summary>
        /// permission user may manage metadata type set in a folder.
        /// </summary>
        public bool CanAdminMetadata
        {
            get { return (this.m_bCanAdminMetadata); }
            set { this.m_bCanAdminMetadata = value; }
        }
        /// <summary>
        /// permission user may manage users for the site
        /// </summary>
        public bool CanAdminUsers
        {
            get { return (this.m_bCanAdminUsers); }
            set { this.m_bCanAdminUsers = value; }
        }
        /// <summary>
        /// permission user may manage xliff
        /// </summary>
        public bool CanAdminXliff
        {
            get { return (this.m_bCanAdminXliff); }
            set { this.m_bCanAdminXliff = value; }
        }
        /// <summary>
        /// permission user may manage synchronization
        /// </summary>
        public bool CanAdminSync
        {
            get { return (this.m_bCanAdminSync); }
            set { this.m_bCanAdminSync = value; }
        }
        /// <summary>
        /// CanUseSync and CanAdminSync are separate fields, so granting admin does not grant use.
        /// </summary>
        public bool CanUseSync
        {
            get { return (this.m_bCanUseSync); }
            set { this.m_bCanUseSync = value; }
        }
        /// <summary>
        /// permission user may create a community group
        /// </summary>
        public bool CanCreateCommunityGroup
        {
            get { return (this.m_bCanCreateCommunityGroup); }
            set { this.m_bCanCreateCommunityGroup = value; }
        }
        /// <summary>
        /// permission user may manage a community group
        /// </summary>
        public bool CanAdminCommunityGroup
        {
            get { return (this.m_bCanAdminCommunityGroup); }
            set { this.m_bCanAdminCommunityGroup = value; }
        }
        /// <summary>
        /// permission user may manage commerce (ecommerce)
        /// </summary>
        public bool IsCommerceAdmin
        {
            get { return (this.m_bCommerceAdmin); }
            set { this.m_bCommerceAdmin = value; }
        }
        /// <summary>
        /// Member admin is stored apart from community admin and user admin; each must be set on
        /// its own.
        /// </summary>
        public bool IsMemberAdmin
        {
            get { return (this.m_bMemberAdmin); }
            set { this.m_bMemberAdmin = value; }
        }
        /// <summary>
        /// permission user can manage their own widgets (in my widgets) or all widgets.
        /// </summary>
        public bool IsWidgetSynchronizer
        {
            get { return (this.m_bWidgetSynchronizer); }
            set { this.m_bWidgetSynchronizer = value; }
        }
        /// <summary>
        /// permission user may manage xml configurations in the site.
        /// </summary>
        public bool CanAdminXml
        {
            get { return (this.m_bCanAdminXml); }
            set { this.m_bCanAdminXml = value; }
        }
        /// <summary>
        /// permission user may manage collections and menus.
        /// </summary>
        public bool CanAdminCollectionMenu
        {
            get { return (this.m_bCanAdminCollectionMenu); }
            set { this.m_bCanAdminCollectionMenu = value; }
        }

        /// <summary>
        /// permission user may edit a taxonomy rule
        /// </summary>
        public bool CanEditRules
        {
            get { return (this.m_bCanEditRules); }
            set { this.m_bCanEditRules = value; }
        }
        /// <summary>
        /// Translation state permission defaults to false like the other flags.
        /// </summary>
        public bool CanAdminTranslationState
        {
            get { return (this.m_bCanAdminTranslationState); }
            set { this.m_bCanAdminTranslationState = value; }
        }
        public bool DxHConnectionUser
        {
            get { return (this.m_bDxHConnectionUser); }
            set { this.m_bDxHConnectionUser = value; }
        }
        public bool DxHConnectionAdmin
        {
            get { return (this.m_bDxHConnectionAdmin); }
            set { this.m_bDxHConnectionAdmin = value; }
        }


        /// <summary>
        /// user id associated with these permissions
        /// </summary>
        public bool UserId
        {
            // The backing field is a bool, so this property holds only true or false, never a
            // numeric id.
            get { return (this.m_nUserId); }
            set { this.m_nUserId = value; }
        }
        /// <summary>
        /// folder id associated with these permissions
        /// </summary>
        public bool FolderId
        {
            // Like UserId, this is bool-typed and can hold only true or false.
            get { return (this.m_nFolderId); }
            set { this.m_nFolderId = value; }
        }

        /// <summary>
        /// taxonomy admin
        /// </summary>
        public bool TaxonomyAdmin
        {
            get { return (this.m_bTaxonomyAdmin); }
            set { this.m_bTaxonomyAdmin = value; }
        }

        /// <summary>
        /// message board
        /// </summary>
        public bool MessageBoardAdmin
        {
            get { return (this.m_bMessageBoardAdmin); }
            set { this.m_bMessageBoardAdmin = value; }
        }

        /// <summary>
        /// The URL aliasing admin flag is kept separate from CanEditAlias.
        /// </summary>
        public bool UrlAliasingAdmin
        {
            get { return (this.m_bUrlAliasingAdmin); }
            set { this.m_bUrlAliasingAdmin = value; }
        }

        public bool IsAnalyticsViewer
        {
            get { return (this.m_bAnalyticsViewer); }
            set { this.m_bAnalyticsViewer = value; }
        }

        public bool IsCommunityAdmin
        {
            get { return (this.m_bCommunityAdmin); }
            set { this.m_bCommunityAdmin = value; }
        }

        public bool SearchAdmin
        {
            get { return (this.m_bSearchAdmin); }
            set { this.m_bSearchAdmin = value; }
        }

        /// <summary>
        /// Returns the same live list as GetCustomAtrributes, so changes made through it show up on
        /// this object.
        /// </summary>
        public CustomAttributeList GetUserAttributes()
        {
            return this.GetCustomAtrributes();
        }
        /// <summary>
        /// Looks up by name through the list indexer; what happens with an unknown name depends on
        /// CustomAttributeList.
        /// </summary>
        public CustomAttribute CustomAttribute(string sName)
        {
            return m_acaCustomAttributes[sName];
        }
        /// <summary>
        /// Setting this replaces the list's attribute array, not the list object itself.
        /// </summary>
        public CustomAttribute[] AttributeList
        {
            get { return (m_acaCustomAttributes.AttributeList); }
            set { m_acaCustomAttributes.AttributeList = value; }
        }
        /// <summary>
        /// Adds a named attribute to this object's own list, which is created together with the
        /// object.
        /// </summary>
        public void Add(string sName)
        {
            m_acaCustomAttributes.Add(sName);
        }
        /// <summary>
        /// Returns the list itself, not a copy.
        /// </summary>
        public CustomAttributeList GetCustomAtrributes()
        {
            return (m_acaCustomAttributes);
        }
    }
}
