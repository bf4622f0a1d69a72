using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms
{
    /// <summary>
    /// Represents property-based criteria used to fetch a list of tasks stored in the CMS.
    /// </summary>
    [Serializable]
    [DataContract]
    public class TaskCriteria : Criteria<TaskProperty>
    {
        /// <summary>
        /// Returns a TaskCriteria object with the default ordering.
        /// </summary>
        public TaskCriteria()
        {
        }
        /// <summary>
        /// Returns a TaskCriteria object ordered by the specified property and direction. 
        /// </summary>
        /// <param name="orderByField">The task property to order the list by.</param>
        /// <param name="orderByDirection">The listing order (ascending or descending).</param>
        public TaskCriteria(TaskProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }
}
