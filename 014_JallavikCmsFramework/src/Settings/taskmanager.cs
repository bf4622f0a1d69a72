using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;

namespace Jallavik.Cms.Framework.Settings
{
    /// <summary>
    /// Facade over the task service. Every call logs a service exception and rethrows it unchanged.
    /// </summary>
    public class TaskManager : CmsApi<TaskManager>
    {
        private ITaskManager _taskManagerService;
        #region Constructors
        public TaskManager() { }
        public TaskManager(ApiAccessMode mode): base(mode) { }
        #endregion

        #region Properties

        protected ITaskManager TaskManagerService
        {
            // Resolved lazily from RequestInformation and cached on this instance.
            get { return _taskManagerService ?? (_taskManagerService = ObjectFactory.GetTaskManager(this.RequestInformation)); }
        }

        #endregion

        #region CRUD

        #region Add

        /// <summary>
        /// Used to add a task
        /// </summary>
        /// <param name="taskData">Data required to create the task</param>
        /// <returns></returns>
        public TaskData Add(TaskData taskData)
        {
            try
            {
                // Returns the service result, so read server-assigned fields from it rather than
                // from taskData.
                return TaskManagerService.Add(taskData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region Update

        /// <summary>
        /// Used to update a task
        /// </summary>
        /// <param name="taskData">Data required to update the task</param>
        /// <returns></returns>
        public TaskData Update(TaskData taskData)
        {
            try
            {
                return TaskManagerService.Update(taskData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region Delete

        /// <summary>
        /// Used to delete a task
        /// </summary>
        /// <param name="id">ID of the task to delete</param>
        public void Delete(long id)
        {
            try
            {
                // Nothing is checked before the service call, and exceptions are logged and then
                // rethrown.
                TaskManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region GetItem

        /// <summary>
        /// Used to get a task by ID
        /// </summary>
        /// <param name="id">ID of the task</param>
        /// <returns></returns>
        public TaskData GetItem(long id)
        {
            try
            {
                return TaskManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region GetList

        /// <summary>
        /// Used to get a list of tasks by criteria
        /// </summary>
        /// <param name="criteria">Criteria used to search for tasks</param>
        /// <returns></returns>
        public List<TaskData> GetList(TaskCriteria criteria)
        {
            try
            {
                // The criteria go through unchanged to the service.
                return TaskManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #endregion
    }
}
