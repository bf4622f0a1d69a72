namespace Jallavik.Cms.Settings
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.ServiceModel;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.Settings;

    #region ITaskCommentManager

    /// <summary>
    /// Task Comment Manager Contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TaskCommentData))]
    [ServiceKnownType(typeof(TaskCommentCriteria))]
    public interface ITaskCommentManager : ICmsObject
    {
        /// <summary>
        /// Adds new Task Comment
        /// </summary>
        /// <param name="taskCommentData">object represents new Task Comment</param>
        /// <returns>a TaskCommentData</returns>
        [OperationContract(Action = "Add")]
        TaskCommentData Add(TaskCommentData taskCommentData);

        /// <summary>
        /// Updates an existing Task Comment
        /// </summary>
        /// <param name="taskCommentData">object represents Task Comment to update</param>
        [OperationContract(Action = "Update")]
        TaskCommentData Update(TaskCommentData taskCommentData);

        /// <summary>
        /// Delete Task Comment by id
        /// </summary>
        /// <param name="id">Task Comment Id</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Retrieves Task Comment by id
        /// </summary>
        /// <param name="id">Task Comment Id</param>
        /// <returns>a TaskCommentData</returns>
        [OperationContract(Action = "GetItem")]
        TaskCommentData GetItem(long id);

        /// <summary>
        /// Gets Task Comment by criteria
        /// </summary>
        /// <param name="criteria"> Task Comment criteria</param>
        /// <returns>a list of TaskCommentData</returns>
        [OperationContract(Action = "GetList")]
        List<TaskCommentData> GetList(TaskCommentCriteria criteria);

        /// <summary>
        /// The criteria is passed by ref so the caller sees changes made during the query. It has
        /// its own wire name so it does not clash with GetList.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<TaskCommentData> GetListRef(ref TaskCommentCriteria criteria);

    }
    #endregion
}
