using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.Framework.Settings
{
    /// <summary>
    /// The generic argument is TaskManager rather than TaskCategoryManager, so whatever CmsApi keys
    /// on that type is shared with TaskManager.
    /// </summary>
    public class TaskCategoryManager : CmsApi<TaskManager>
    {
        private ITaskCategoryManager _taskCategoryManagerService;
        #region Constructors
        public TaskCategoryManager() { }
        public TaskCategoryManager(ApiAccessMode mode): base(mode) { }
        #endregion

        #region Properties

        protected ITaskCategoryManager TaskCategoryManagerService
        {
            // Created lazily from RequestInformation and cached, so later calls reuse the first
            // context.
            get { return _taskCategoryManagerService ?? (_taskCategoryManagerService = ObjectFactory.GetTaskCategoryManager(this.RequestInformation)); }
        }

        #endregion

        #region CRUD

        #region Add

        /// <summary>
        /// Used to add task category units
        /// </summary>
        /// <param name="taskCategoryData">Represents the data required to create an instance of a task category</param>
        /// <returns></returns>
        public TaskCategoryData Add(TaskCategoryData taskCategoryData)
        {
            try
            {
                // Exceptions from the service are logged, then rethrown with throw; so the stack
                // trace is kept.
                return TaskCategoryManagerService.Add(taskCategoryData);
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
        /// Used to update the task category
        /// </summary>
        /// <param name="taskCategoryData">Data required to update the task category</param>
        /// <returns></returns>
        public TaskCategoryData Update(TaskCategoryData taskCategoryData)
        {
            try
            {
                return TaskCategoryManagerService.Update(taskCategoryData);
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
        /// Used to delete a task category
        /// </summary>
        /// <param name="id">ID of the task category to delete</param>
        public void Delete(long id)
        {
            try
            {
                // Nothing is checked before the call; the service decides what a missing id does.
                TaskCategoryManagerService.Delete(id);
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
        /// used to get a task category by ID
        /// </summary>
        /// <param name="id">ID of the task category</param>
        /// <returns></returns>
        public TaskCategoryData GetItem(long id)
        {
            try
            {
                return TaskCategoryManagerService.GetItem(id);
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
        /// Used to get a list of taskcategorydata by criteria
        /// </summary>
        /// <param name="criteria">Criteria used to search for taskcategories</param>
        /// <returns></returns>
        public List<TaskCategoryData> GetList(TaskCategoryCriteria criteria)
        {
            try
            {
                // The criteria pass through unchanged.
                return TaskCategoryManagerService.GetList(criteria);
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
