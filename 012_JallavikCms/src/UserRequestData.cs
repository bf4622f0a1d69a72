using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// Parameters used to filter the list of users
    /// UserRequestData extends PageRequestData.  The UserRequestData properties include:
    /// Type: Filters the record type, either users or groups.  Possible values are:
    /// -1 Retrieve all user and groups.
    /// 1 Retrieve the list of users.
    /// 2 Retrieve the list of groups.
    /// 
    /// RequiredFlag : Filters on whether the comment is required.  Possible values are:
    /// &lt; 0 Retrieve all users regardless of flag state
    /// 0 Retrieve users without required select state
    /// 1 Retrieve users with required select state
    /// 
    /// 
    /// OrderBy : Name of the field on which to sort.
    /// SearchText : Text to use for sorting.
    /// OrderDirection : Direction of the order by where: 
    /// True =  Ascending;    False :  Descending
    /// </summary>
    [Serializable]
    public class UserRequestData : PageRequestData
    {
        /// <summary>
        /// The values of <see cref="Type"/>: -1 all users and groups, 1 users (the membership
        /// provider lists members with it), 2 groups.
        /// </summary>
        public enum UserType
        {
            All = -1,
            Member = 1,
            Group = 2
        }

        /// <summary>
        /// Defaults to -1, which means all users and groups.
        /// </summary>
        private int m_intType = -1;

        /// <summary>
        /// Defaults to -1, which means users not associated with a group.
        /// </summary>
        private long m_intGroup = -1;

        /// <summary>
        /// Defaults to 0, which means users without the required state; pass a negative value to
        /// ignore the flag.
        /// </summary>
        private int m_intRequiredFlag = 0;

        /// <summary>
        /// Defaults to sorting by last_name.
        /// </summary>
        private string m_strOrderBy = "last_name";

        private string m_strSearchText = "";

        /// <summary>
        /// A string such as "ASC", not the boolean the summary describes.
        /// </summary>
        private string m_strOrderDirection = "ASC";

        /// <summary>
        /// Type: Filters the record type, either users or groups.  Possible values are:
        /// -1 Retrieve all user and groups.
        /// 1 Retrieve the list of users.
        /// 2 Retrieve the list of groups.  The group.GetGroup function should be used to retrieve objects of this type.
        /// </summary>
        public int Type
        {
            get { return (this.m_intType); }
            set { this.m_intType = value; }
        }
        /// <summary>
        /// Group : The record ID of the group for which to filter.
        /// -1 : Retrieves users not associated with a group.
        /// numeric value:  retrieves all users in the indicated group.
        /// </summary>
        public long Group
        {
            get { return (this.m_intGroup); }
            set { this.m_intGroup = value; }
        }
        /// <summary>
        /// RequiredFlag : Filters on whether the comment is required.  Possible values are:
        /// &lt; 0 Retrieve all users regardless of flag state
        /// 0 Retrieve users without required select state
        /// 1 Retrieve users with required select state
        /// </summary>
        public int RequiredFlag
        {
            get { return (this.m_intRequiredFlag); }
            set { this.m_intRequiredFlag = value; }
        }
        /// <summary>
        /// OrderBy : Name of the field on which to sort.
        /// Possible values are: user_id, username, first_name, last_name, is_Required flag, domain, displayName, email, FolderId and EditorOption. 
        /// </summary>
        public string OrderBy
        {
            get { return (this.m_strOrderBy); }
            set { this.m_strOrderBy = value; }
        }
        /// <summary>
        /// SearchText : Text to use for sorting.
        /// </summary>
        public string SearchText
        {
            get { return (this.m_strSearchText); }
            set { this.m_strSearchText = value; }
        }
        /// <summary>
        /// OrderDirection : Direction of the order by where: 
        /// True =  Ascending;    False :  Descending
        /// </summary>
        public string OrderDirection
        {
            get { return (this.m_strOrderDirection); }
            set { this.m_strOrderDirection = value; }
        }
    }
}
