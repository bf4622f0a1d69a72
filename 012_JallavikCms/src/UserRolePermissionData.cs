using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    /// <summary>
    /// Represents the CMS UserRolePermission object definition. Used to track User Role definitions
    /// </summary>
    [Serializable]
    public class UserRolePermissionData : CMSObject
    {
        /// <summary>
        /// RolePermissionId - Gets or sets the role permission Id of this role.
        /// </summary>
        protected long m_nUserRolePermissionId = -1;
        /// <summary>
        /// RolePermissionName - Gets or sets the role permission name of this role.
        /// </summary>
        protected string m_nUserRolePermissionName = "";
        /// <summary>
        /// RolePermissionDescription - Gets or sets the role permission description of this role.
        /// </summary>
        protected string m_nUserRolePermissionDescription = "";

        /// <summary>
        /// User defined attribute list
        /// </summary>
        private CustomAttributeList m_acaCustomAttributes = new CustomAttributeList();

        /// <summary>
        /// RolePermissionId - Gets or sets the role permission Id of this role.
        /// </summary>
        public long RolePermissionId
        {
            // Defaults to -1 until the permission is stored or loaded.
            get { return (this.m_nUserRolePermissionId); }
            set { this.m_nUserRolePermissionId = value; }
        }
        /// <summary>
        /// RolePermissionName - Gets or sets the role permission name of this role.
        /// </summary>
        public string RolePermissionName
        {
            get { return (this.m_nUserRolePermissionName); }
            set { this.m_nUserRolePermissionName = value; }
        }
        /// <summary>
        /// RolePermissionDescription - Gets or sets the role permission description of this role.
        /// </summary>
        public string RolePermissionDescription
        {
            get { return (this.m_nUserRolePermissionDescription); }
            set { this.m_nUserRolePermissionDescription = value; }
        }

        /// <summary>
        /// Looks up by name through the list indexer.
        /// </summary>
        public CustomAttribute CustomAttribute(string sName)
        {
            return m_acaCustomAttributes[sName];
        }
        /// <summary>
        /// Setting this replaces the attribute array inside the existing list.
        /// </summary>
        public CustomAttribute[] AttributeList
        {
            get { return (m_acaCustomAttributes.AttributeList); }
            set { m_acaCustomAttributes.AttributeList = value; }
        }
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
