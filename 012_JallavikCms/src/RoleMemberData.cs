using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    /// <summary>
    /// RoleMemberData 
    /// </summary>
    [Serializable]
    public class RoleMemberData : CMSObject
    {
        /// <summary>
        /// Specifies the type of role member
        /// </summary>
        public enum RoleMemberType
        {
            /// <summary>
            /// Specifies a user
            /// </summary>
            User = 1,
            /// <summary>
            /// Specifies a group
            /// </summary>
            Group = 2,
            /// <summary>
            /// Specifies user member of a group
            /// </summary>
            MemberUser = 3,
            /// <summary>
            /// Specifies member group of a group
            /// </summary>
            MemberGroup = 4,
            // Names the data layer (043) uses: a user group is a Group; AD and community groups have their own numbers.
            UserGroup = Group,
            ADGroup = 5,
            CUG = 6
        }

        /// <summary>
        /// RoleType identifies CMS eight defined Role or User Custom Roles which are Core API Roles defined
        /// by CMS users
        /// </summary>
        public enum RoleType
        {
            /// <summary>
            /// eight defined Role
            /// </summary>
            CmsSystem = 1,
            /// <summary>
            /// custom Roles defined
            /// </summary>
            CustomUser = 2
        }

        /// <summary>
        /// RoleTypeRanges identifies CMS eight defined Role or User Custom Roles which are Core API Roles defined
        /// by CMS users
        /// </summary>
        public enum RoleTypeRanges
        {
            /// <summary>
            /// eight defined Role Min
            /// </summary>
            CmsSystemMin = 1,
            /// <summary>
            /// eight defined Role Max end of values
            /// </summary>
            CmsSystemMax = 999,
            /// <summary>
            /// custom Roles defined start of user
            /// </summary>
            CustomUserMin = 1000
        }

        /// <summary>
        /// user role name prefix used when RoleType = RoleType.CustomUser
        /// </summary>
        protected const string CUSTOM_USER_ROLE_NAME_PREFIX = "userrole_";

        /// <summary>
        /// The member ID of the permission entry
        /// </summary>
        protected long m_RoleMemberId = -1;
        /// <summary>
        /// Specifies whether the member is a user or group
        /// </summary>
        protected RoleMemberType m_MemberType = RoleMemberType.User;
        /// <summary>
        /// The member name of the role
        /// </summary>
        protected string m_strMemberName = "";

        /// <summary>
        /// User defined attribute list
        /// </summary>
        private CustomAttributeList m_acaCustomAttributes = new CustomAttributeList();

        /// <summary>
        /// The member ID of the permission entry
        /// </summary>
        public long MemberId
        {
            // Defaults to -1 until a member is assigned.
            get { return (this.m_RoleMemberId); }
            set { this.m_RoleMemberId = value; }
        }

        /// <summary>
        /// Specifies the RoleMemberType 
        /// </summary>
        public RoleMemberType MemberType
        {
            // Defaults to User; Group, MemberUser and MemberGroup must be set explicitly.
            get { return (this.m_MemberType); }
            set { m_MemberType = value; }
        }

        /// <summary>
        /// The member name of the role
        /// </summary>
        public string MemberName
        {
            get { return (this.m_strMemberName); }
            set { this.m_strMemberName = value; }
        }

        /// <summary>
        /// Returns the same live list as GetCustomAtrributes.
        /// </summary>
        public CustomAttributeList GetUserAttributes()
        {
            return this.GetCustomAtrributes();
        }

        /// <summary>
        /// static Helper Method to determine role base type for passed in RoleId
        /// </summary>
        /// <param name="RoleId"></param>
        /// <returns></returns>
        public static RoleType GetRoleType(long RoleId)
        {
            // Zero is not a member of RoleType, so ids of 0 or below fall through and return
            // (RoleType)0. For example, GetRoleType(0) is neither CmsSystem nor CustomUser.
            RoleType rrRoleType = (RoleType)0;
            // System ids run from 1 to 999, and custom ids start at 1000, so every positive id
            // falls in exactly one range. For example, 999 is CmsSystem and 1000 is CustomUser.
            if ((RoleId >= (long)RoleTypeRanges.CmsSystemMin) & (RoleId <= (long)RoleTypeRanges.CmsSystemMax))
            {
                rrRoleType = RoleType.CmsSystem;
            }
            else
            {
                // Only reached for ids below 1 or above 999; ids below 1 stay at the zero value.
                if (RoleId >= (long)RoleTypeRanges.CustomUserMin)
                {
                    rrRoleType = RoleType.CustomUser;
                }
            }
            return rrRoleType;
        }

        /// <summary>
        /// static Helper Method to determine if soley passed is RoleType = RoleType.CmsSystem
        /// for the passed in RoleId
        /// </summary>
        /// <param name="RoleId"></param>
        /// <returns></returns>
        public static bool IsRoleTypeSystem(long RoleId)
        {
            // Ids of 0 or below return false, the same as custom ids.
            bool rrRoleBool = false;
            if ((RoleId >= (long)RoleTypeRanges.CmsSystemMin) & (RoleId <= (long)RoleTypeRanges.CmsSystemMax))
            {
                rrRoleBool = true;
            }
            else
            {
                if (RoleId >= (long)RoleTypeRanges.CustomUserMin)
                {
                    rrRoleBool = false;
                }
            }
            return rrRoleBool;
        }
        /// <summary>
        /// static Helper Method to determine if soley passed is RoleType = RoleType.CustomUser
        /// for the passed in RoleId
        /// </summary>
        /// <param name="RoleId"></param>
        /// <returns></returns>
        public static bool IsRoleTypeUser(long RoleId)
        {
            // Ids of 0 or below return false, so a false result does not mean the id is a system
            // role.
            bool rrRoleBool = false;
            if ((RoleId >= (long)RoleTypeRanges.CmsSystemMin) & (RoleId <= ((long)RoleTypeRanges.CmsSystemMax)))
            {
                rrRoleBool = false;
            }
            else
            {
                if (RoleId >= (long)RoleTypeRanges.CustomUserMin)
                {
                    rrRoleBool = true;
                }
            }
            return rrRoleBool;
        }
        /// <summary>
        /// Returns Minimal start of User Role Type ID Range
        /// </summary>
        /// <returns></returns>
        public static long GetMinValueForRoleTypeUserId()
        {
            // New custom role ids must be at least this value to be classified as CustomUser.
            return ((long)RoleTypeRanges.CustomUserMin);
        }
        /// <summary>
        /// Returns the name prefix used for User Role Type names
        /// </summary>
        /// <returns></returns>
        public static string GetNamePrefixForRoleTypeUser()
        {
            // Names of custom user roles start with "userrole_".
            return (RoleMemberData.CUSTOM_USER_ROLE_NAME_PREFIX);
        }

        /// <summary>
        /// Looks up a single attribute by name through the list indexer.
        /// </summary>
        public CustomAttribute CustomAttribute(string sName)
        {
            return m_acaCustomAttributes[sName];
        }
        public CustomAttribute[] AttributeList
        {
            get { return (m_acaCustomAttributes.AttributeList); }
            set { m_acaCustomAttributes.AttributeList = value; }
        }
        public void Add(string sName)
        {
            m_acaCustomAttributes.Add(sName);
        }
        public CustomAttributeList GetCustomAtrributes()
        {
            return (m_acaCustomAttributes);
        }
    }
}
