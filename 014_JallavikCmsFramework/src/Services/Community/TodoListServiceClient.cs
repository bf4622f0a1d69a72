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
    public class TodoListServiceClient : ServiceClient<ITodoList>, ITodoList
    {
        /// <summary>
        /// Unity's constructor, passing only the service path.
        /// </summary>
        [InjectionConstructor]
        public TodoListServiceClient() : 
                base("TodoListService.svc")
        {
        }

        public TodoListServiceClient(String authenticationToken) : 
                base("TodoListService.svc", authenticationToken)
        {
        }

        public TodoListData Add(TodoListData todoItem)
        {
            // The result is returned unchanged. Nothing is copied onto the argument, so the caller
            // reads any new Id from the return value.
            return this.ServiceInstance.Add(todoItem);
        }

        public TodoListData Update(TodoListData todoItem)
        {
            return this.ServiceInstance.Update(todoItem);
        }

        public void Delete(Int64 id)
        {
            this.ServiceInstance.Delete(id);
        }

        public TodoListData GetItem(Int64 id)
        {
            return this.ServiceInstance.GetItem(id);
        }

        public List<TodoListData> GetList(Criteria<TodoListProperty> criteria)
        {
            // Uses GetList directly, so the criteria's PagingInfo receives no total from this
            // client.
            return this.ServiceInstance.GetList(criteria);
        }

        /// <summary>
        /// Explicit ICmsObject property sharing the base's RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }

}
