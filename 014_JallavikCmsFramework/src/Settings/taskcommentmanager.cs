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
    /// Facade over the task comment service. Each call logs any exception and rethrows it
    /// unchanged.
    /// </summary>
    public class TaskCommentManager : CmsApi<TaskCommentManager>
    {
        private ITaskCommentManager _taskCommentManagerService;
        #region Constructors
        public TaskCommentManager() { }
        public TaskCommentManager(ApiAccessMode mode): base(mode) { }
        #endregion

        #region Properties

        protected ITaskCommentManager TaskCommentManagerService
        {
            // Created on first use from RequestInformation and then reused by every later call.
            get { return _taskCommentManagerService ?? (_taskCommentManagerService = ObjectFactory.GetTaskCommentManager(this.RequestInformation)); }
        }

        #endregion

        #region CRUD

        #region Add

        /// <summary>
        /// Used to add task comment units
        /// </summary>
        /// <param name="taskCommentData">Represents the data required to create an instance of a task comment</param>
        /// <returns></returns>
        public TaskCommentData Add(TaskCommentData taskCommentData)
        {
            try
            {
                // Returns the service's copy, so read any stored values from the result.
                return TaskCommentManagerService.Add(taskCommentData);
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
        /// Used to update the task comment
        /// </summary>
        /// <param name="taskCommentData">Data required to update the task comment</param>
        /// <returns></returns>
        public TaskCommentData Update(TaskCommentData taskCommentData)
        {
            try
            {
                return TaskCommentManagerService.Update(taskCommentData);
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
        /// Used to delete a task comment
        /// </summary>
        /// <param name="id">ID of the task comment to delete</param>
        public void Delete(long id)
        {
            try
            {
                // Nothing is checked here, and failures are logged before they are rethrown.
                TaskCommentManagerService.Delete(id);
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
        /// used to get a task comment by ID
        /// </summary>
        /// <param name="id">ID of the task comment</param>
        /// <returns></returns>
        public TaskCommentData GetItem(long id)
        {
            try
            {
                return TaskCommentManagerService.GetItem(id);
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
        /// Used to get a list of taskcommentdata by criteria
        /// </summary>
        /// <param name="criteria">Criteria used to search for taskcomments</param>
        /// <returns></returns>
        public List<TaskCommentData> GetList(TaskCommentCriteria criteria)
        {
            try
            {
                // Paging and filtering come entirely from the criteria passed in.
                return TaskCommentManagerService.GetList(criteria);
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
