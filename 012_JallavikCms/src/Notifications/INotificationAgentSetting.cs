using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Notifications
{
    using Common;

    /// <summary>
    /// Filter and sort fields for Criteria of NotificationAgentProperty; values follow declaration
    /// order, so append rather than reorder.
    /// </summary>
    public enum NotificationAgentProperty
    {
        /// <summary>
        /// Member order sets each field's underlying value.
        /// </summary>
        Id,
        Name,
        Description,
        /// <summary>
        /// TypeName is stored as a string naming the agent's type.
        /// </summary>
        TypeName,
        IsEnabled,

        // The names the business objects of part 005 give these properties.
        AgentId = Id,
        Type = TypeName
    }
    /// <summary>
    /// Interface for the NotificationAgentSetting Business Logic Layer.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(NotificationAgentData))]
    [ServiceKnownType(typeof(NotificationAgentCriteria))]
    [ServiceKnownType(typeof(NotificationAgentProperty))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    public interface INotificationAgentSetting : ICmsObject
    {
        #region CURD operation

        /// <summary>
        /// This method adds a new NotificationAgentSetting
        /// </summary>
        /// <param name="agentData">Instance of NotificationAgentData containing NotificationAgentSetting data.  This type MUST have an Id of 0, indicating it is a new instance</param>
        /// <returns>An NotificationAgentData that represents the  notification agent settings that was added including the notificationAgentSettingId</returns>
        [OperationContract(Action = "Add")]
        NotificationAgentData Add(NotificationAgentData agentData);

        /// <summary>
        /// This method deletes a notification agent setting from the system
        /// </summary>
        /// <param name="id">The id of NotificationAgentSettingData object.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// This method retrieves a notification agent from the database
        /// </summary>
        /// <param name="id">ID of the NotificationAgentSetting to Get</param>
        /// <returns>An NotificationAgentSettingData object that represents the NotificationAgentSetting to find</returns>
        [OperationContract(Action = "GetItem")]
        NotificationAgentData GetItem(long id);

        /// <summary>
        /// Gets the notification agent setting list.
        /// </summary>
        /// <param name="criteria">The order by criteria.</param>
        /// <returns>A list of NotificationAgentSettingData.</returns>
        [OperationContract(Action = "GetList")]
        List<NotificationAgentData> GetList(Criteria<NotificationAgentProperty> criteria);

        /// <summary>
        /// This method return a list of notification agent settings
        /// </summary>
        /// <param name="criteria">The order by criteria</param>
        /// <returns>A list of notification agent settings</returns>
        [OperationContract(Action = "GetListInternal", Name="GetListInternal")]
        List<NotificationAgentData> GetListRef(ref Criteria<NotificationAgentProperty> criteria);

        /// <summary>
        /// This method updates a notification agent setting
        /// </summary>
        /// <param name="agentData">NotificationAgentData.</param>
        [OperationContract(Action = "Update")]
        NotificationAgentData Update(NotificationAgentData agentData);

        /// <summary>
        /// Gets the agent.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns>An NotificationAgent object that represents the NotificationAgentSetting to find</returns>
        [OperationContract(Action = "GetAgent")]
        NotificationAgent GetAgent(long id);

        /// <summary>
        /// Gets the registered agent list.
        /// </summary>
        /// <returns>A list of registred agents</returns>
        [OperationContract(Action = "GetRegisteredAgentList")]
        List<NotificationAgent> GetRegisteredAgentList();
        #endregion
    }
}
