/*
 * Manages task categories, and writes and reads take different routes. Add, Update and Delete each
 * build a new EkTaskType from the request information. GetList reads through a lazily created
 * TaskCategoryManagerDal and then asks EkTaskType for each returned category's task types and
 * attaches them. GetItem is GetList with a single id filter. Add, Update, Delete, GetItem and
 * GetList wrap their work in start and end log calls, with the end call in a finally block, so it
 * is written even when an exception escapes.
 */
namespace Jallavik.Cms.BusinessObjects.Settings
{
    using System.Collections.Generic;
    using Jallavik.Cms.BusinessObjects.Settings.DataIO;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Settings;
    using Microsoft.VisualBasic;

    public class TaskCategoryManager : CmsBusinessObject, ITaskCategoryManager
    {
        /// <summary>
        /// Created on first use by the TaskCategoryManagerDal property and reused for the life of
        /// this manager.
        /// </summary>
        TaskCategoryManagerDal _taskCategoryManagerDal = null;

        public TaskCategoryManager() : base() { }
        public TaskCategoryManager(EkRequestInformation requestInformation) : base(requestInformation) { }

        private TaskCategoryManagerDal TaskCategoryManagerDal
        {
            get
            {
                // Built on first access, so RequestInformation only has to be set by then. If it
                // is still null, InvalidObjectException is thrown instead of creating a DAL
                // without request context.
                if (null == _taskCategoryManagerDal)
                {
                    if (null == this.RequestInformation)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _taskCategoryManagerDal = new TaskCategoryManagerDal(this.RequestInformation);
                }
                return _taskCategoryManagerDal;
            }
        }

        /// <summary>
        /// Method to add a TaskCategory object
        /// </summary>
        /// <param name="taskCategoryData">Data to insert</param>
        /// <returns>The newly inserted object</returns>
        public TaskCategoryData Add(TaskCategoryData taskCategoryData)
        {
            Log.WriteStartMethod();
            try
            {
                // Validation runs before anything is written, so a failure here changes nothing,
                // and the finally block still logs the method end.
                this.ValidateDataObject(taskCategoryData);
                Jallavik.Cms.Content.EkTaskType NewRequest = new Jallavik.Cms.Content.EkTaskType(this.RequestInformation);
                // js receives the new id by reference from AddTaskType. It starts as a boxed 0, so
                // if it comes back unchanged, Id is set to 0.
                object js = 0;
                long tid = 0;
                // Only the title comes from the caller; the description is empty and the remaining
                // arguments are fixed.
                NewRequest.AddTaskType(taskCategoryData.Title, string.Empty, 0L, true, ref js);
                // The returned value is parsed as text. For example, a returned 42 sets Id to 42,
                // while a non-numeric value leaves Id as the caller supplied it.
                if (long.TryParse(js.ToString(), out tid))
                {
                    taskCategoryData.Id = tid;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
            // The same instance passed in is returned, with its id filled in place.
            return taskCategoryData;
        }

        /// <summary>
        /// Updates a TaskCategory in the system.
        /// </summary>
        /// <param name="TaskCategoryData">Data to update</param>
        /// <returns>The updated TaskCategory</returns>
        public TaskCategoryData Update(TaskCategoryData taskCategoryData)
        {
            Log.WriteStartMethod();
            try
            {
                ValidateDataObject(taskCategoryData);
                Jallavik.Cms.Content.EkTaskType NewRequest = new Jallavik.Cms.Content.EkTaskType(this.RequestInformation);
                // Only Id and Title are sent, so no other field on the data object is written by
                // this update.
                NewRequest.UpdateTaskCategory(taskCategoryData.Id, taskCategoryData.Title);
                // The input object is returned as given, not re-read from the store.
                return taskCategoryData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the TaskCategory from the CMS.
        /// </summary>
        /// <param name="id">The id of the TaskCategory to delete</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                Jallavik.Cms.Content.EkTaskType NewRequest = new Jallavik.Cms.Content.EkTaskType(this.RequestInformation);
                // Deletion is by id alone, with no validation or read of the category first.
                NewRequest.DeleteTaskType(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retreives a TaskCategory with matching id from the CMS.
        /// </summary>
        /// <param name="id">The id of the TaskCategory to retreive</param>
        /// <returns>The data retreived</returns>
        public TaskCategoryData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                TaskCategoryCriteria criteria = new TaskCategoryCriteria();
                // A single equality filter on Id. If several rows match, only the first is
                // returned, and an unknown id gives null.
                criteria.AddFilter(TaskCategoryProperty.Id, CriteriaFilterOperator.EqualTo, id);
                List<TaskCategoryData> list = this.GetList(criteria);
                if (list.Count > 0)
                {
                    return list[0];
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

        /// <summary>
        /// Returns a list of TaskCategory based on the passed in criteria
        /// </summary>
        /// <param name="criteria">The criteria to use for selection</param>
        /// <returns>A list of TaskCategory data</returns>
        public List<TaskCategoryData> GetList(TaskCategoryCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                List<TaskCategoryData> lst;
                lst = TaskCategoryManagerDal.GetList(criteria);
                // A null result from the DAL is returned as is, and only non-empty lists are
                // enriched.
                if (lst != null && lst.Count > 0)
                {
                    // Each category triggers its own SelectAllTaskTypes call, so N categories cost
                    // N extra lookups after the DAL query.
                    lst.ForEach(delegate(TaskCategoryData tc)
                    {
                        this.FillTaskCategoryProperties(tc);
                    });
                }
                return lst;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Forwards the same criteria instance, so changes made to its properties during the query
        /// reach the caller, but the ref variable itself is never reassigned.
        /// </summary>
        List<TaskCategoryData> ITaskCategoryManager.GetListRef(ref TaskCategoryCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Turns the Collection rows returned by SelectAllTaskTypes for this category into
        /// TaskTypeData entries, each copying the description, the title and the active flag
        /// converted to int.
        /// </summary>
        void FillTaskCategoryProperties(TaskCategoryData taskcategory)
        {
            List<TaskTypeData> tasktypelist = new List<TaskTypeData>();
            Jallavik.Cms.Content.EkTaskType NewRequest = new Jallavik.Cms.Content.EkTaskType(this.RequestInformation);
            // Each item is a Microsoft.VisualBasic Collection indexed here by string keys that
            // match column names.
            foreach (Collection tasktype in NewRequest.SelectAllTaskTypes(taskcategory.ID))
            {
                TaskTypeData tasktypedata = new TaskTypeData();
                tasktypedata.CategoryID = taskcategory.ID;
                tasktypedata.Description = tasktype["task_type_description"].ToString();
                tasktypedata.Title = tasktype["task_type_title"].ToString();
                tasktypedata.Active = System.Convert.ToInt32(tasktype["active"]);
                tasktypelist.Add(tasktypedata);
            }
            // Types is assigned only when at least one task type was found, so a category with
            // none keeps its existing Types value.
            if (tasktypelist.Count > 0)
            {
                taskcategory.Types = tasktypelist.ToArray();
            }
        }
    }
}
