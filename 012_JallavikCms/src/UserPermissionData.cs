/*
 * Extends PermissionData with the owner of a permission set and its target. It adds user and group
 * ids, names, domains and display names, the content or folder id, and flags for private content
 * and inheritance. Validate holds the only logic and checks just that a target is given through
 * ContentId or FolderId.
 */
namespace Jallavik.Cms
{
    using System;
    using Jallavik.Cms.Common;

    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using Jallavik.Cms;

    [Serializable()]
    public class UserPermissionData : PermissionData
    {
        #region Member Variables
        string m_strUserGroupName = "";
        string m_strDomain = "";
        string m_strDisplayUserName = "";
        string m_strDisplayUserGroupName = "";

        /// <summary>
        /// UserId and FolderId start at -1, while GroupId and ContentId start at 0. The FolderId
        /// default is what makes a fresh instance fail Validate.
        /// </summary>
        long m_intUserId = -1;
        long m_intFolderId = -1;
        string m_strUserName = "";
        string m_strGroupDomain = "";
        bool m_bMembershipUser = false;
        long m_intGroupId = 0;
        long m_intContentId = 0;

        /// <summary>
        /// Private-content and inheritance state. InheritedFrom starts at 0, and nothing here ties
        /// it to IsInherited.
        /// </summary>
        bool m_bIsPrivate = false;
        bool m_bIsInherited = false;
        long m_intInheritedFrom = 0;
        #endregion

        #region Properties
        /// <summary>
        /// Returns the User Id of the user.
        /// </summary>
        public long UserId
        {
            get
            {
                return this.m_intUserId;
            }
            set
            {
                this.m_intUserId = value;
            }
        }
        /// <summary>
        /// Returns the Group Id.
        /// </summary>
        public long GroupId
        {
            get
            {
                return this.m_intGroupId;
            }
            set
            {
                this.m_intGroupId = value;
            }
        }

        /// <summary>
        /// Returns the User Group Name
        /// </summary>
        public string GroupName
        {
            get
            {
                return this.m_strUserGroupName;
            }
            set
            {
                this.m_strUserGroupName = value;
            }
        }
        /// <summary>
        /// Returns the domain nname
        /// </summary>
        public string Domain
        {
            get
            {
                return this.m_strDomain;
            }
            set
            {
                this.m_strDomain = value;
            }
        }
        /// <summary>
        /// Returns the group domain name.
        /// </summary>
        public string GroupDomain
        {
            get
            {
                return this.m_strGroupDomain;
            }
            set
            {
                this.m_strGroupDomain = value;
            }
        }
        /// <summary>
        /// Returns true if user is membership user.
        /// </summary>
        public bool IsMembershipUser
        {
            get
            {
                return this.m_bMembershipUser;
            }
            set
            {
                this.m_bMembershipUser = value;
            }
        }
        /// <summary>
        /// Returns the DisplayUser name ("UserName - Domain") format.
        /// </summary>
        public string DisplayUserName
        {
            get
            {
                return this.m_strDisplayUserName;
            }
            // Stored as given; nothing in this class builds the name-and-domain format the summary
            // describes.
            set
            {
                this.m_strDisplayUserName = value;
            }
        }
        /// <summary>
        /// Returns the Display User Name ("UserName - GroupDomain") format.
        /// </summary>
        public string DisplayGroupName
        {
            get
            {
                return this.m_strDisplayUserGroupName;
            }
            // Stored as given; nothing in this class composes this display text.
            set
            {
                this.m_strDisplayUserGroupName = value;
            }
        }
        /// <summary>
        /// Returns the username.
        /// </summary>
        public string UserName
        {
            get
            {
                return m_strUserName;
            }
            set
            {
                this.m_strUserName = value;
            }
        }

        public long ContentId
        {
            get
            {
                return this.m_intContentId;
            }
            set
            {
                this.m_intContentId = value;
            }
        }

        public long FolderId
        {
            get
            {
                return this.m_intFolderId;
            }
            set
            {
                this.m_intFolderId = value;
            }
        }

        public bool IsPrivateContent
        {
            get
            {
                return this.m_bIsPrivate;
            }
            set
            {
                this.m_bIsPrivate = value;
            }
        }

        public bool IsInherited
        {
            get
            {
                return this.m_bIsInherited;
            }
            set
            {
                this.m_bIsInherited = value;
            }
        }

        public long InheritedFrom
        {
            get
            {
                return this.m_intInheritedFrom;
            }
            set
            {
                this.m_intInheritedFrom = value;
            }
        }

        #endregion

        #region Constructor / Destructor
        public UserPermissionData()
            : base()
        {
        }
        #endregion

        #region Methods

        /// <summary>
        /// Adds one error only when ContentId is not positive and FolderId is negative. The
        /// defaults, ContentId 0 and FolderId -1, fail. ContentId 0 with FolderId 0 passes, and so
        /// does ContentId 42 with FolderId -1. No other field is checked.
        /// </summary>
        public override ValidationResults Validate()
        {
            ValidationResults validationResults = new ValidationResults();

            if (this.ContentId <= 0 && this.FolderId < 0)
            {
                // The result targets this instance and carries no key, tag or validator, so
                // callers get only the message text and the target.
                validationResults.AddResult(
                    new ValidationResult(GetMessage("invalid content or folder id"), this, null, null, null));
            }

            return validationResults;
        }
        #endregion
    }
}
