/*
 * Adds, updates, deletes and lists tasks: writes go through an EkTask object filled from TaskData,
 * while reads go through a data-access object built on first use. Before a write,
 * ValidateDataObject fills in missing language ids from the request, and SQL errors whose message
 * names tasks_FK01 or tasks_FK02 are turned into CmsException messages. Listed tasks are enriched
 * with creator and last-commenter details fetched through a cached EkUser.
 */
using System;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Linq;

using Jallavik.Cms;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.User;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Content;

using Jallavik.Cms.BusinessObjects.Settings.DataIO;

namespace Jallavik.Cms.BusinessObjects.Settings
{
    public class TaskManager : CmsBusinessObject, ITaskManager, Jallavik.Cms.ICmsObject
    {
        #region Private Variables

        private Jallavik.Cms.BusinessObjects.Settings.DataIO.TaskManagerDal _taskManagerDal = null;
        /// <summary>
        /// Created on the first read of ekUser and reused for every task filled afterwards.
        /// </summary>
        private EkUser _ekuser = null;

        #endregion Private Variables

        #region Constructor

        public TaskManager()
            : base()
        {
        }

        public TaskManager(EkRequestInformation requestInformation)
            : base(requestInformation)
        {

        }

        #endregion Constructor

        #region Managers

        private EkUser ekUser
        {
            get
            {
                if (_ekuser == null)
                {
                    _ekuser = new EkUser(this.RequestInformation);
                }
                return _ekuser;
            }
        }

        #endregion Managers

        #region Private Members

        private Jallavik.Cms.BusinessObjects.Settings.DataIO.TaskManagerDal TaskManagerDal
        {
            get
            {
                if (_taskManagerDal == null)
                {
                    // The request is checked only when the data-access object is first built;
                    // without it an InvalidObjectException is thrown.
                    if (this.RequestInformation == null)
                        throw new Jallavik.Cms.Common.InvalidObjectException("RequestInformation property must be set before using class.");
                    _taskManagerDal = new Jallavik.Cms.BusinessObjects.Settings.DataIO.TaskManagerDal(RequestInformation);
                }
                return _taskManagerDal;
            }
        }

        #endregion Managers

        #region Public Methods

        /// <summary>
        /// Validates, copies every field onto a new EkTask, saves it, then reads the new TaskID
        /// back into the passed object, which is the one returned.
        /// </summary>
        public TaskData Add(TaskData taskData)
        {
            Log.WriteStartMethod();

            try
            {
                ValidateDataObject(taskData);

                EkTask ekTask = new EkTask(RequestInformation);
                this.CopyTaskDataToEkTask(taskData, ekTask);
                ekTask.AddTask(); // this method currently has no return value
                taskData.TaskID = ekTask.TaskID; // need to get the id of the new task
            }
            catch (SqlException ex)
            {
                // The constraint is matched by name inside the SQL message text; any other
                // SqlException is rethrown with its stack intact, and exceptions that are not
                // SqlException are not caught here.
                if (ex.Message.Contains("tasks_FK01"))
                {
                    throw new CmsException("Invalid UserId supplied for TaskData.AssignedByUserID");
                }
                else if (ex.Message.Contains("tasks_FK02"))
                {
                    throw new CmsException("Invalid ContentId and ContentLanguage combination supplied for TaskData.ContentId");
                }
                else
                {
                    throw;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }


            return taskData;
        }

        /// <summary>
        /// Same flow as Add without reading an id back; the TaskID from taskData is copied onto
        /// EkTask along with all other fields.
        /// </summary>
        public TaskData Update(TaskData taskData)
        {
            Log.WriteStartMethod();

            try
            {
                // Validate
                ValidateDataObject(taskData);

                // Set the freshly updated TaskData onto EkTask
                EkTask ekTask = new EkTask(RequestInformation);
                this.CopyTaskDataToEkTask(taskData, ekTask);

                // Persist
                ekTask.UpdateTask();  // this method currently has no return value
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                if (ex.Message.Contains("tasks_FK01"))
                {
                    throw new CmsException("Invalid UserId supplied for TaskData.AssignedByUserID");
                }
                else if (ex.Message.Contains("tasks_FK02"))
                {
                    throw new CmsException("Invalid ContentId and ContentLanguage combination supplied for TaskData.ContentId");
                }
                else
                {
                    throw;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
            return taskData;
        }

        public void Delete(long id)
        {
            Log.WriteStartMethod();

            try
            {
                EkTask ekTask = new EkTask(RequestInformation);
                // The id is passed as a string with 0 as the second argument; the string returned
                // is ignored.
                ekTask.DeleteTasks(id.ToString(), 0);  // returns some string
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        /// <summary>
        /// Filters by Id through GetList, so a found task already has its user details filled;
        /// returns null when nothing matches.
        /// </summary>
        public TaskData GetItem(long id)
        {
            Log.WriteStartMethod();

            try
            {

                TaskCriteria criteria = new TaskCriteria();
                criteria.AddFilter(TaskProperty.Id, CriteriaFilterOperator.EqualTo, id);

                List<TaskData> taskList = GetList(criteria);
                if (taskList.Count > 0)
                {
                    return taskList[0];
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        public List<TaskData> GetList(TaskCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                List<TaskData> taskList = TaskManagerDal.GetList(criteria);

                // A null or empty list is returned as it is; otherwise each task is changed in
                // place by FillTaskProperties.
                if (taskList != null && taskList.Count > 0)
                {
                    taskList.ForEach(t => FillTaskProperties(t));
                }

                return taskList;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Explicit interface member; the ref criteria is passed on and never reassigned.
        /// </summary>
        List<TaskData> ITaskManager.GetListRef(ref TaskCriteria criteria)
        {
            return this.GetList(criteria);
        }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// User lookups happen only for ids above zero; for example, CreatedByUserID 0 leaves
        /// UserInfo untouched. The comment name and email are set only when the last commenter's
        /// record is found.
        /// </summary>
        private TaskData FillTaskProperties(TaskData task)
        {
            if (task.CreatedByUserID > 0)
            {
                task.UserInfo = ekUser.GetUserDataById(task.CreatedByUserID, true, true);
            }
            if (task.LastCommentUserID > 0)
            {
                UserData lastCommentUserInfo = ekUser.GetUserDataById(task.LastCommentUserID, true, true);
                if (lastCommentUserInfo != null)
                { 
                    task.CommentDisplayName = lastCommentUserInfo.DisplayUserName;
                    task.CommentEmail = lastCommentUserInfo.Email;
                }
            }
            return task;
        }

        /// <summary>
        /// Copies each TaskData field one to one onto the EkTask, so AddTask and UpdateTask see
        /// only the fields copied here.
        /// </summary>
        private void CopyTaskDataToEkTask(TaskData data, EkTask task)
        {
            task.AssignedByUser = data.AssignedByUser;
            task.AssignedByUserID = data.AssignedByUserID;
            task.AssignedToUser = data.AssignedToUser;
            task.AssignedToUserGroup = data.AssignedToUserGroup;
            task.AssignedToUserID = data.AssignedToUserID;
            task.AssignToUserGroupID = data.AssignToUserGroupID;
            task.CommentDisplayName = data.CommentDisplayName;
            task.CommentEmail = data.CommentEmail;
            task.CommentURI = data.CommentURI;
            task.ContentID = data.ContentID;
            task.ContentLanguage = data.ContentLanguage;
            task.ContentTitle = data.ContentTitle;
            task.ContentType = data.ContentType;
            task.CreatedByUser = data.CreatedByUser;
            task.CreatedByUserID = data.CreatedByUserID;
            task.DateCreated = data.DateCreated;
            task.DateModified = data.DateModified;
            task.Description = data.Description;
            task.DisplayDateCreated = data.DisplayDateCreated;
            task.DisplayDateModified = data.DisplayDateModified;
            task.DueDate = data.DueDate;
            task.ImpersonateUser = data.ImpersonateUser;
            task.Language = data.Language;
            task.LanguageID = data.LanguageID;
            task.LastComment = data.LastComment;
            task.ParentID = data.ParentID;
            task.Priority = data.Priority;
            task.StartDate = data.StartDate;
            task.State = data.State;
            task.TaskID = data.TaskID;
            task.TaskTitle = data.TaskTitle;
            task.TaskTypeID = data.TaskTypeID;
            task.UserInfo = data.UserInfo;

            task.FolderId = data.FolderId;
 
        }

        /// <summary>
        /// Runs the base checks, then fills in missing language ids when a content item is set,
        /// changing the caller's object. Example: ContentID 42 with ContentLanguage 0 and request
        /// language 2 gets ContentLanguage 2; ContentID 0 leaves both language fields as they are.
        /// </summary>
        protected void ValidateDataObject(TaskData data)
        {
            base.ValidateDataObject(data);

            if (data.ContentID > 0 && data.ContentLanguage <= 0)
            {
                data.ContentLanguage = this.RequestInformation.ContentLanguage; // default to the current language
            }
            if (data.ContentID > 0 && data.LanguageID <= 0)
            {
                data.LanguageID = this.RequestInformation.ContentLanguage; // default to the current language
            }
        }
        #endregion Private Methods
    }
}
