using System;
using System.Linq;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Organization
{
    /// <summary>
    /// Defines the n criteria that a taxonomy item must meet to be returned from a request.
    /// </summary>
    [DataContract()]
    [Serializable]
    public class TaxonomyItemCriteria : Criteria<TaxonomyItemProperty>
    {
        public TaxonomyItemCriteria()
            : base()
        {
        }

        /// <summary>
        /// Sorts taxonomy item results by the given property and direction.
        /// </summary>
        public TaxonomyItemCriteria(TaxonomyItemProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }

        /// <summary>
        /// Indicates whether or not all lazy loaded children are loaded.
        /// </summary>
        public bool ReturnRecursiveChildren
        {
            // Defaults to false. Set it to true to ask for all lazily loaded children rather than
            // one level.
            get;
            set;
        }
    }
}
