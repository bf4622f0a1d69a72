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
    public class TodoItemCommentServiceClient : ServiceClient<ITodoItemComment>, ITodoItemComment
    {
        /// <summary>
        /// Unity's constructor: service path only, no token.
        /// </summary>
        [InjectionConstructor]
        public TodoItemCommentServiceClient() : 
                base("TodoItemCommentService.svc")
        {
        }

        public TodoItemCommentServiceClient(String authenticationToken) : 
                base("TodoItemCommentService.svc", authenticationToken)
        {
        }

        public TodoItemCommentData Add(TodoItemCommentData todoItemComment)
        {
            return this.ServiceInstance.Add(todoItemComment);
        }

        public TodoItemCommentData Update(TodoItemCommentData todoItemComment)
        {
            return this.ServiceInstance.Update(todoItemComment);
        }

        public void Delete(Int64 id)
        {
            this.ServiceInstance.Delete(id);
        }

        public TodoItemCommentData GetItem(Int64 id)
        {
            return this.ServiceInstance.GetItem(id);
        }

        public List<TodoItemCommentData> GetList(TodoItemCommentCriteria criteria)
        {
            // Calls GetList rather than GetListRef, so nothing in the criteria's PagingInfo is
            // updated by this client.
            return this.ServiceInstance.GetList(criteria);
        }

        /// <summary>
        /// Explicit ICmsObject property bound to the base's RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }

}
