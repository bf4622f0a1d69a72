using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.ToDo
{
    ///<summary>
    /// Encapsulates the criteria used to query the system for TODO item comments.
    ///</summary>
    [Serializable]
    [DataContract]
    public class TodoItemCommentCriteria : Criteria<TodoItemCommentProperty>
    {
        public TodoItemCommentCriteria()
        { }

        /// <summary>
        /// Passes the sort field and direction to the Criteria base. The parameterless constructor
        /// leaves ordering to the base defaults.
        /// </summary>
        public TodoItemCommentCriteria(TodoItemCommentProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }
    }
}
