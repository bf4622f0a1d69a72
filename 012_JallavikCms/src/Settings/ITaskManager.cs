namespace Jallavik.Cms.Settings
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.Settings;

    #region ITaskManager

    /// <summary>
    /// Task Manager Contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TaskData))]
    [ServiceKnownType(typeof(TaskCriteria))]
    public interface ITaskManager : ICmsObject
    {
        /// <summary>
        /// Adds new Task
        /// </summary>
        /// <param name="taskData">object represents new Task</param>
        /// <returns>a TaskData</returns>
        [OperationContract(Action = "Add")]
        TaskData Add(TaskData taskData);

        /// <summary>
        /// Updates an existing Task
        /// </summary>
        /// <param name="taskData">object represents Task to update</param>
        [OperationContract(Action = "Update")]
        TaskData Update(TaskData taskData);

        /// <summary>
        /// Delete Task by id
        /// </summary>
        /// <param name="id">Task Id</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Retrieves Task by id
        /// </summary>
        /// <param name="id">Task Id</param>
        /// <returns>a TaskData</returns>
        [OperationContract(Action = "GetItem")]
        TaskData GetItem(long id);

        /// <summary>
        /// Gets Task by criteria
        /// </summary>
        /// <param name="criteria"> Task criteria</param>
        /// <returns>a list of TaskData</returns>
        [OperationContract(Action = "GetList")]
        List<TaskData> GetList(TaskCriteria criteria);

        /// <summary>
        /// The criteria is passed by ref so the caller sees changes made during the query. It has
        /// its own wire name so it does not clash with GetList.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<TaskData> GetListRef(ref TaskCriteria criteria);
    }
    #endregion    
}
