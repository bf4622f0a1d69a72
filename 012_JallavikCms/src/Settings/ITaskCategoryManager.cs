namespace Jallavik.Cms.Settings
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.Settings;

    #region ITaskCategoryManager

    /// <summary>
    /// Task Category Manager Contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TaskCategoryData))]
    [ServiceKnownType(typeof(TaskCategoryCriteria))]
    public interface ITaskCategoryManager : ICmsObject
    {
        /// <summary>
        /// Adds new Task Category
        /// </summary>
        /// <param name="taskData">object represents new Task Category</param>
        /// <returns>a TaskCategoryData</returns>
        [OperationContract(Action = "Add")]
        TaskCategoryData Add(TaskCategoryData taskData);

        /// <summary>
        /// Updates an existing Task Category
        /// </summary>
        /// <param name="taskData">object represents Task Category to update</param>
        [OperationContract(Action = "Update")]
        TaskCategoryData Update(TaskCategoryData taskData);

        /// <summary>
        /// Delete Task Category by id
        /// </summary>
        /// <param name="id">Task Category Id</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Retrieves Task Category by id
        /// </summary>
        /// <param name="id">Task Category Id</param>
        /// <returns>a TaskCategoryData</returns>
        [OperationContract(Action = "GetItem")]
        TaskCategoryData GetItem(long id);
        
        /// <summary>
        /// Gets Task Category by criteria
        /// </summary>
        /// <param name="criteria"> Task Category criteria</param>
        /// <returns>a list of TaskCategoryData</returns>
        [OperationContract(Action = "GetList")]
        List<TaskCategoryData> GetList(TaskCategoryCriteria criteria);

        /// <summary>
        /// The criteria is passed by ref so the caller sees changes such as paging results. It has
        /// its own wire name so it does not clash with GetList.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<TaskCategoryData> GetListRef(ref TaskCategoryCriteria criteria);

    }
    #endregion
}
