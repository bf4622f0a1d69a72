namespace Jallavik.Cms.Framework.Services.Community
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.ToDo;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This client should really be used only for internal purposes.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class TodoItemServiceClient : ServiceClient<ITodoItem>, ITodoItem
    {
        /// <summary>
        /// Constructor that Unity uses; it passes only the path.
        /// </summary>
        [InjectionConstructor]
        public TodoItemServiceClient() : 
                base("TodoItemService.svc")
        {
        }

        public TodoItemServiceClient(String authenticationToken) : 
                base("TodoItemService.svc", authenticationToken)
        {
        }

        public TodoItemData Add(TodoItemData todoItem)
        {
            return this.ServiceInstance.Add(todoItem);
        }

        public TodoItemData Update(TodoItemData todoItem)
        {
            return this.ServiceInstance.Update(todoItem);
        }

        public void Delete(Int64 id)
        {
            this.ServiceInstance.Delete(id);
        }

        public TodoItemData GetItem(Int64 id)
        {
            return this.ServiceInstance.GetItem(id);
        }

        public List<TodoItemData> GetList(Criteria<TodoItemProperty> criteria)
        {
            // The generic criteria goes to GetList, not GetListRef, so no record total is copied
            // back to the caller.
            return this.ServiceInstance.GetList(criteria);
        }

        /// <summary>
        /// Explicit ICmsObject view of the inherited RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }

}
