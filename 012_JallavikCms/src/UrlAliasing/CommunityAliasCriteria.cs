using System.Linq.Expressions;
using System.Runtime.Serialization;
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.UrlAliasing
{
    ///<summary>
    /// Encapsulates the criteria used to query the system for community component aliases (these are the <b>User profile</b>, <b>User messaging</b>, <b>Mailing list administrator</b>, <b>Mailing list viewer</b>, <b>Group administrator</b>, and <b>Group viewer</b> component aliases.)
    ///</summary>
    [Obsolete]
    [Serializable]
    [DataContract]
    public class CommunityAliasCriteria : Criteria<CommunityAliasProperty>
    {
        /// <summary>
        /// The class is marked Obsolete without a message, so any use of it compiles with a plain
        /// obsolete warning.
        /// </summary>
        public CommunityAliasCriteria()
        { }

        /// <summary>
        /// Passes the sort field and direction to the Criteria base.
        /// </summary>
        public CommunityAliasCriteria(CommunityAliasProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }
    }
}
