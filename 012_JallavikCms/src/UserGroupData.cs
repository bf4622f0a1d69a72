using System;
using Jallavik.Cms.Common;
using System.Xml.Serialization;
using System.ComponentModel;


namespace Jallavik.Cms
{
	/// <summary>
	/// Contains information about user groups.
	/// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.Organization.UserGroupManager"/>
    [Serializable()]
	public class UserGroupData : CmsData<UserGroupData>
	{

		/// <summary>
		/// Name, the deprecated GroupName and the deprecated GroupDisplayName all read and write
		/// this one field, so setting any of them changes all three. Text fields start as empty
		/// strings, so a group read before it is filled gives "" rather than null.
		/// </summary>
		string m_strGroupName = "";
		/// <summary>
		/// Shared by Id and the deprecated GroupId, so either setter changes both.
		/// </summary>
		private long m_intGroupId;
		/// <summary>
		/// Backs only the deprecated GroupDomain. It is separate from m_strDomain, which backs
		/// Domain, so the two can hold different values.
		/// </summary>
		string m_strGroupDomain = "";
		/// <summary>
		/// This field and the user fields below (user names, email, first and last name,
		/// membership-user flag) back deprecated members only.
		/// </summary>
		private long m_intUserId;
		string m_strGroupPath = "";
		string m_strGroupDisplayName = "";
		string m_strDisplayUserName = "";
		string m_strUserName = "";
		string m_strDomain = "";
		string m_strEmail = "";
		string m_strUserFirstName = "";
		string m_strUserLastName = "";
		/// <summary>
		/// Backs IsMemberShipGroup. IsMemberShipUser has its own field below, so the two flags are
		/// independent.
		/// </summary>
		bool m_bIsMemeberShipGroup;
		bool m_bIsMemberShipUser;
		/// <summary>
		/// Backs UserCount. It stays -1 until a count is set, so a count that was never set can be
		/// told apart from an empty group's 0.
		/// </summary>
		int m_intRecordsAffected = -1;
		string m_usergroupdescription = string.Empty;

        /// <summary>
        /// (Deprecated in 8.5) Gets or sets the ID of a user.
        /// </summary>
        /// <value>An Int64.</value>
        [Obsolete("Deprecated in 8.5."), EditorBrowsable(EditorBrowsableState.Never)]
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
        /// Gets or sets the unique identifier for this group.
        /// </summary>
        /// <value>An Int64.</value>
        public override long Id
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
        /// (Deprecated in 8.5. Use <see cref="Id"/>.) Gets or sets the identifier for this user group.
        /// </summary>
        /// <value>An Int64.</value>
        [Obsolete("Deprecated in 8.5.  Use Id."), EditorBrowsable(EditorBrowsableState.Never)]
        public long GroupId
        {
            get
            {
                return this.m_intGroupId;
            }
            set
            {
                // Writes the same field as Id.
                this.m_intGroupId = value;
            }
        }

        /// <summary>
        /// (Deprecated in 8.5, use <see cref="Name"/> instead) Gets or sets the name of a user group.
        /// </summary>
        /// <value>A String.</value>
        [Obsolete("Deprecated in 8.5, use the Name property instead."), EditorBrowsable(EditorBrowsableState.Never)]
        public string GroupName
        {
            get
            {
                return this.m_strGroupName;
            }
            set
            {
                // Writes the same field as Name and GroupDisplayName.
                this.m_strGroupName = value;
            }
        }

        /// <summary>
        /// Gets or sets the user group description.
        /// </summary>
        /// <value>The user group description.</value>
        public string UserGroupDescription
        {
            get
            {
                return this.m_usergroupdescription;
            }
            set
            {
                this.m_usergroupdescription = value;
            }
        }

        /// <summary>
        /// Gets or sets the domain of a user group.
        /// </summary>
        /// <value>A String.</value>
        public string Domain
        {
            get
            {
                return this.m_strDomain;
            }
            set
            {
                // Writing Domain leaves GroupDomain unchanged.
                this.m_strDomain = value;
            }
        }

        /// <summary>
        /// Gets or sets the name of a user group.
        /// </summary>
        /// <value>A <see cref="String"/>.</value>
        public string Name
        {
            get
            {
                return this.m_strGroupName;
            }
            set
            {
                this.m_strGroupName = value;
            }
        }

        /// <summary>
        /// Gets or sets the path to a group.
        /// </summary>
        /// <value>A <see cref="String"/>.</value>
        public string GroupPath
        {
            get
            {
                return this.m_strGroupPath;
            }
            set
            {
                this.m_strGroupPath = value;
            }
        }

        /// <summary>
        /// An EkEnumeration.CmsUserGroupType specifying the type of the group.
        /// </summary>
        /// <value>An Integer.</value>
        public int GroupType { get; set; }

        /// <summary>
        /// Gets or sets whether a group is a .NET MembershipGroup.
        /// </summary>
        /// <value>A Boolean.</value>
        public bool IsMemberShipGroup
        {
            get
            {
                return this.m_bIsMemeberShipGroup;
            }
            set
            {
                this.m_bIsMemeberShipGroup = value;
            }
        }

        /// <summary>
        /// (Deprecated in 8.5, use <see cref="Name"/> instead) Gets or sets the name of a user group.
        /// </summary>
        /// <value>A String.</value>
        [Obsolete("Deprecated in 8.5, use the Name property instead."), EditorBrowsable(EditorBrowsableState.Never)]
        public string GroupDisplayName
        {
            get
            {
                return this.m_strGroupName;
            }
            set
            {
                // Despite the display-name wording, this writes the group name behind Name.
                this.m_strGroupName = value;
            }
        }

        /// <summary>
        /// Gets the count of users in the user group.
        /// </summary>
        /// <value>An Integer.</value>
        public int UserCount
        {
            get
            {
                // A result of -1 means no count was set, not a negative number of users.
                return this.m_intRecordsAffected;
            }
            set
            {
                this.m_intRecordsAffected = value;
            }
        }

        /// <summary>
        /// (Deprecated in 8.5.) Gets the domain of a nested group.
        /// </summary>
        /// <value>A String.</value>
        [Obsolete("Deprecated in 8.5."), EditorBrowsable(EditorBrowsableState.Never)]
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
        /// (Deprecated in 8.5.) Gets the user name of a user.
        /// </summary>
        /// <value>A String.</value>
        [Obsolete("Deprecated in 8.5."), EditorBrowsable(EditorBrowsableState.Never)]
        public string UserName
        {
            get
            {
                return this.m_strUserName;
            }
            set
            {
                this.m_strUserName = value;
            }
        }

        /// <summary>
        /// (Deprecated in 8.5.) Gets the display name of a user for a group.
        /// </summary>
        /// <value>A String.</value>
        [Obsolete("Deprecated in 8.5."), EditorBrowsable(EditorBrowsableState.Never)]
        public string DisplayUserName
        {
            get
            {
                return this.m_strDisplayUserName;
            }
            set
            {
                this.m_strDisplayUserName = value;
            }
        }

        /// <summary>
        /// (Deprecated in 8.5.) Gets ta value indicating whether a user is a .NET MembershipUser.
        /// </summary>
        /// <value>A Boolean.</value>
        [Obsolete("Deprecated in 8.5."), EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsMemberShipUser
        {
            get
            {
                return this.m_bIsMemberShipUser;
            }
            set
            {
                this.m_bIsMemberShipUser = value;
            }
        }

        /// <summary>
        /// (Deprecated in 8.5.) Gets the email of a user.
        /// </summary>
        /// <value>A String.</value>
        [Obsolete("Deprecated in 8.5."), EditorBrowsable(EditorBrowsableState.Never)]
        public string Email
        {
            get
            {
                return this.m_strEmail;
            }
            set
            {
                this.m_strEmail = value;
            }
        }

        /// <summary>
        /// (Deprecated in 8.5.) Gets the first name of a user.
        /// </summary>
        /// <value>A String.</value>
        [Obsolete("Deprecated in 8.5."), EditorBrowsable(EditorBrowsableState.Never)]
        public string FirstName
        {
            get
            {
                return this.m_strUserFirstName;
            }
            set
            {
                this.m_strUserFirstName = value;
            }
        }

        /// <summary>
        /// (Deprecated in 8.5.) Gets the last name of a user.
        /// </summary>
        /// <value>A String.</value>
        [Obsolete("Deprecated in 8.5."), EditorBrowsable(EditorBrowsableState.Never)]
        public string LastName
        {
            get
            {
                return this.m_strUserLastName;
            }
            set
            {
                this.m_strUserLastName = value;
            }
        }


	}
}
