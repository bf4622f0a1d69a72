/*
 * Implements ITaskCategoryManager on the client side. It sends task category create, update,
 * delete, lookup and paged-list requests to TaskCategoryService.svc through the base
 * ServiceInstance. Each operation makes one call and closes the service in a finally block. Add
 * writes the new Id back onto the caller's object and GetList copies the paging total back, so a
 * caller that keeps its own instances sees the server's values.
 */
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class TaskCategoryServiceClient : ServiceClient<ITaskCategoryManager>, ITaskCategoryManager, ICmsObject
    {
        #region

        #region Construction

        /// <summary>
        /// Unity uses this parameterless constructor, which sends no authentication token.
        /// </summary>
        [InjectionConstructor]
        public TaskCategoryServiceClient() : base("TaskCategoryService.svc")
        {
        }

        public TaskCategoryServiceClient(string authenticationToken) : base("TaskCategoryService.svc", authenticationToken)
        {
        }

        #endregion

        #region Public Methods


        public TaskCategoryData Add(TaskCategoryData taskData)
        {
            try
            {
                // The result can be a different object from taskData, so its Id is copied onto the
                // argument and a caller holding taskData gets the stored Id. If the service
                // returns null, reading result.Id throws, and the finally block still closes the
                // service.
                var result = ServiceInstance.Add(taskData);
                taskData.Id = result.Id;
                return result;
            }
            finally
            {
                CloseService();
            }
        }

        public TaskCategoryData Update(TaskCategoryData taskData)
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


        public TaskCategoryData GetItem(long id)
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

        public List<TaskCategoryData> GetList(TaskCategoryCriteria criteria)
        {
            try
            {
                // The ref call may replace theCriteria, so TotalRecords is copied back onto the
                // caller's criteria. Both PagingInfo objects must be non-null.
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
        /// The interface's ref form goes through GetList, which calls ServiceInstance and not this
        /// method, so the two do not loop.
        /// </summary>
        List<TaskCategoryData> ITaskCategoryManager.GetListRef(ref TaskCategoryCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Routes the ICmsObject property to the RequestInformation held by ServiceClient.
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
