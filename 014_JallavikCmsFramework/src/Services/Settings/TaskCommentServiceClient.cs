/*
 * Implements ITaskCommentManager on the client side. It sends task comment add, update, delete,
 * get and paged-list requests to TaskCommentService.svc through the base ServiceInstance. Each
 * operation makes one service call, and a finally block then calls CloseService even if the call
 * throws. Add returns the service's object without touching the argument, while GetList writes the
 * paging total back onto the caller's criteria.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class TaskCommentServiceClient : ServiceClient<ITaskCommentManager>, ITaskCommentManager, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity picks this constructor; no authentication token is passed on.
        /// </summary>
        [InjectionConstructor]
        public TaskCommentServiceClient() : base("TaskCommentService.svc")
        {
        }

        public TaskCommentServiceClient(string authenticationToken)
            : base("TaskCommentService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Only the returned object reflects what the service stored; the taskCommentData argument
        /// is not updated here.
        /// </summary>
        public TaskCommentData Add(TaskCommentData taskCommentData)
        {
            try
            {
                return ServiceInstance.Add(taskCommentData);
            }
            finally
            {
                CloseService();
            }
        }

        public TaskCommentData Update(TaskCommentData taskCommentData)
        {
            try
            {
                return ServiceInstance.Update(taskCommentData);
            }
            finally
            {
                CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        public TaskCommentData GetItem(long id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        public List<TaskCommentData> GetList(TaskCommentCriteria criteria)
        {
            try
            {
                // If the ref call hands back a different criteria object, copying TotalRecords
                // keeps the caller's criteria in step. criteria.PagingInfo must not be null.
                var theCriteria = criteria;
                var list = ServiceInstance.GetListRef(ref theCriteria);
                criteria.PagingInfo.TotalRecords = theCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delegates to GetList, which calls ServiceInstance, so the caller's variable keeps its
        /// reference while its paging total is updated.
        /// </summary>
        List<TaskCommentData> ITaskCommentManager.GetListRef(ref TaskCommentCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Makes ICmsObject's RequestInformation the same value as the base class's property.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get => base.RequestInformation;
            set => base.RequestInformation = value;
        }

        #endregion

        #endregion
    }
}
