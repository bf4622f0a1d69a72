using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms
{
    /// <summary>
    /// Criteria for listing user groups, ordered by a UserGroupProperty field.
    /// </summary>
    [Serializable]
    [DataContract]
    public class UserGroupCriteria : Criteria<UserGroupProperty>
    {
        /// <summary>
        /// Default public constructor
        /// </summary>
        public UserGroupCriteria()
        { }

        /// <summary>
        /// Initializes a new instance of the UserGroupCriteria class.
        /// </summary>
        /// <param name="orderByField"></param>
        /// <param name="orderByDirection"></param>
        public UserGroupCriteria(UserGroupProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }
    }
}
