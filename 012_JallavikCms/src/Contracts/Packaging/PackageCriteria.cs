using Jallavik.Cms.Common;
using System;

namespace Jallavik.Cms.Contracts.Packaging
{
    /// <summary>
    /// Package inquiry criteria
    /// </summary>
    [Serializable]
    public class PackageCriteria : Criteria<PackageProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PackageCriteria"/> class.
        /// </summary>
        public PackageCriteria()
            : base()
        {

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PackageCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public PackageCriteria(PackageProperty orderByField, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {

        }
    }
}
