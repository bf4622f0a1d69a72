using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.ToDo
{
    ///<summary>
    /// Encapsulates the criteria used to query the system for TODO lists.
    ///</summary>
    [Serializable]
    [DataContract]
    public class TodoListCriteria : Criteria<TodoListProperty>
    {
        public TodoListCriteria()
        { }

        /// <summary>
        /// Passes the sort field and direction to the Criteria base. The parameterless constructor
        /// keeps the base defaults.
        /// </summary>
        public TodoListCriteria(TodoListProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }
    }
}
