using System;
using System.Linq;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Organization
{
    /// <summary>
    /// Defines the n criteria that a custom property must meet to be returned from a request.
    /// </summary>
    [DataContract()]
    [Serializable]
    public class TaxonomyCustomPropertyCriteria : Criteria<TaxonomyCustomProperty>
    {
        /// <summary>
        /// Criteria c'tor
        /// </summary>
        public TaxonomyCustomPropertyCriteria()
        {
        }
    }
}
