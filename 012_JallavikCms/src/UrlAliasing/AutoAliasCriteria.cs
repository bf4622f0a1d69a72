using System.Linq.Expressions;
using System.Runtime.Serialization;
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.UrlAliasing
{
    ///<summary>
    /// Encapsulates the criteria used to query the system for auto aliasing.
    ///</summary>
    [Serializable]
    [DataContract]
    public class AutoAliasCriteria : Criteria<AutoAliasProperty>
    {
        public AutoAliasCriteria()
        { }

        /// <summary>
        /// Passes the sort field and direction to the Criteria base. The parameterless constructor
        /// keeps the base defaults.
        /// </summary>
        public AutoAliasCriteria(AutoAliasProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }
    }
}
