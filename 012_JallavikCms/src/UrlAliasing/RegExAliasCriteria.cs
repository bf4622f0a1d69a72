using System.Linq.Expressions;
using System.Runtime.Serialization;
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.UrlAliasing
{
    ///<summary>
    /// Encapsulates the criteria used to query the system for Regular Expression URL Aliases.
    ///</summary>
    [Serializable]
    [DataContract]
    public class RegExAliasCriteria : Criteria<RegExAliasProperty>
    {
        public RegExAliasCriteria()
        { }

        /// <summary>
        /// Passes the sort field and direction to the Criteria base. The parameterless constructor
        /// keeps the base defaults.
        /// </summary>
        public RegExAliasCriteria(RegExAliasProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }
    }
}
