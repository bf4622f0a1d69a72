using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    /// <summary>
    /// Defines criteria when retrieving task category data.
    /// </summary>
    [Serializable()]
    [DataContractAttribute()]
    public class TaskCategoryCriteria : Criteria<TaskCategoryProperty>
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public TaskCategoryCriteria()
            : base() { }
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="orderByField">Field to use when ordering task category data.</param>
        /// <param name="orderByDirection">Direction to use when ordering task category data.</param>
        public TaskCategoryCriteria(TaskCategoryProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
    }
}
