/*
 * Implements ITaskManager on the client side. It forwards task create, update, delete, get and
 * paged-list calls to TaskService.svc through the base ServiceInstance and closes the service in a
 * finally block after each call. Add copies the new Id onto the caller's TaskData, and GetList
 * copies the paging total back onto the caller's criteria.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class TaskServiceClient : ServiceClient<ITaskManager>, ITaskManager, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity builds the client through this constructor, which names the endpoint without a
        /// token.
        /// </summary>
        [InjectionConstructor]
        public TaskServiceClient() : base("TaskService.svc")
        {
        }

        public TaskServiceClient(string authenticationToken) : base("TaskService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Methods

        public TaskData Add(TaskData taskData)
        {
            try
            {
                // The returned object may not be taskData itself, so its Id is written onto the
                // argument for callers that keep using the original. A null result would throw on
                // result.Id, and the finally block still runs.
                var result = ServiceInstance.Add(taskData);
                taskData.Id = result.Id;
                return result;
            }
            finally
            {
                CloseService();
            }
        }

        public TaskData Update(TaskData taskData)
        {
            try
            {
                return ServiceInstance.Update(taskData);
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


        public TaskData GetItem(long id)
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

        public List<TaskData> GetList(TaskCriteria criteria)
        {
            try
            {
                // theCriteria may be swapped by the ref call, so TotalRecords is copied back to
                // the caller's criteria afterwards.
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
        /// The ref parameter is never reassigned here; GetList updates the paging total on the
        /// object it refers to.
        /// </summary>
        List<TaskData> ITaskManager.GetListRef(ref TaskCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Exposes the base RequestInformation through the ICmsObject interface.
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
