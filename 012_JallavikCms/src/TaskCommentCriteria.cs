using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    /// <summary>
    /// Defines criteria when retrieving task comment data.
    /// </summary>
    [Serializable()]
    [DataContractAttribute()]
    public class TaskCommentCriteria : Criteria<TaskCommentProperty>
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public TaskCommentCriteria()
            : base() { }
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="orderByField">Field to use when ordering task comment data.</param>
        /// <param name="orderByDirection">Direction to use when ordering task comment data.</param>
        public TaskCommentCriteria(TaskCommentProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
    }
}
