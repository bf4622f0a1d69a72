using Jallavik.Cms.Common;
using System;
using System.Data.Common;
using System.Xml.Serialization;
using System.Runtime.Serialization;

namespace Jallavik.Cms.User
{
    /// <summary>
    /// Represents values used to select users from the data source.
    /// </summary>
    /// <remarks>
    /// <para>
    /// The <see cref="UserProperty"/> property specifies the field used to sort the returned users.
    /// </para>
    /// </remarks>
    [Serializable, DataContract]
    public class UserCriteria : Criteria<UserProperty>
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the UserCriteria class.
        /// </summary>
        public UserCriteria()
        { }

        /// <summary>
        /// Initializes a new instance of the UserCriteria class.
        /// </summary>
        /// <param name="orderByField">Specifies the user property to use in sorting the returned users.</param>
        /// <param name="orderByDirection">Specifies the direction to sort the returned users in.</param>
        public UserCriteria(UserProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {  }
        #endregion
        /// <summary>
        /// Only this member and the base data are marked for the data contract; it defaults to
        /// false when not sent.
        /// </summary>
        [DataMember]        
        public Boolean ReturnCustomProperties
        {
            get;
            set;
        }
   }
}
