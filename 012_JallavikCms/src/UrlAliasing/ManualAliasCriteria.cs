using System.Linq.Expressions;
using System.Runtime.Serialization;
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.UrlAliasing
{
    ///<summary>
    /// Encapsulates the criteria used to query the system for manual aliasing.
    ///</summary>
    [Serializable]
    [DataContract]
    public class ManualAliasCriteria : Criteria<ManualAliasProperty>
    {
        public ManualAliasCriteria()
        { }

        /// <summary>
        /// Passes the sort field and direction to the Criteria base. The parameterless constructor
        /// keeps the base defaults.
        /// </summary>
        public ManualAliasCriteria(ManualAliasProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }
    }
}
