using System;
using System.Linq;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Organization
{
    /// <summary>
    /// Defines the n criteria that a taxonomy must meet to be returned from a request.
    /// </summary>
    [DataContract()]
    [Serializable]
    public class TaxonomyCriteria : Criteria<TaxonomyProperty>
    {
        public TaxonomyCriteria()
            : base()
        {
        }

        /// <summary>
        /// Sorts taxonomy results by the given property and direction.
        /// </summary>
        public TaxonomyCriteria(TaxonomyProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }

        /// <summary>
        /// Indicates whether or not all lazy loaded children are loaded.
        /// </summary>
        public bool ReturnRecursiveChildren
        {
            // Defaults to false, so only the first level of lazily loaded children is requested
            // unless it is set.
            get;
            set;
        }
    }
}
