namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Represents the business facilities exposed by the CmsContentWorkflowConfigurationManager
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ContentWorkflowDefinitionData))]
    [ServiceKnownType(typeof(ContentWorkflowDefinitionCriteria))]
    public interface IContentWorkflowConfigurationManager : ICmsObject
    {
        /// <summary>
        /// Gets all of the workflow configurations
        /// </summary>
        /// <returns>Returns a list of workflow configurations</returns>
        [OperationContract(Action = "GetWorkflowList")]
        List<ContentWorkflowConfigurationData> GetWorkflowList();

        /// <summary>
        /// Gets a workflow configuration by its name and assembly (Class name and Assembly Qualified Name)
        /// </summary>
        /// <param name="className">Class name of the workflow definition</param>
        /// <param name="assemblyName">Assembly name of the workflow definition</param>
        /// <returns>Returns the workflow configuration specified by the class and assembly name arguments</returns>
        [OperationContract(Action = "GetWorkflowItem")]
        ContentWorkflowConfigurationData GetWorkflowItem(string className, string assemblyName);

        /// <summary>
        /// Gets all of the workflow activities defined for the specified content workflow definition class and assembly
        /// </summary>
        /// <param name="className">Class name of the workflow definition</param>
        /// <param name="assemblyName">Assembly name of the workflow definition</param>
        /// <returns>Returns a collection of workflow activities for the workflow state machine</returns>
        [OperationContract(Action = "GetWorkflowActivities")]
        List<ContentWorkflowConfigurationActivity> GetWorkflowActivities(string className, string assemblyName);

        /// <summary>
        /// Gets all of the activity names defined for the specified Content Workflow Definition class and assembly
        /// </summary>
        /// <param name="className">Class name of content workflow definition</param>
        /// <param name="assemblyName">Assembly name of content workflow definition</param>
        /// <returns>Returns a list of all the activity names</returns>
        [OperationContract(Action = "GetWorkflowActivityNames")]
        List<string> GetWorkflowActivityNames(string className, string assemblyName);

        /// <summary>
        /// Gets a list of all unique transition state bookmark names for a given activity.
        /// </summary>
        /// <param name="className">Class name of the content workflow definition</param>
        /// <param name="assemblyName">Assembly name of the content workflow definition</param>
        /// <param name="activityName">Name of the activity</param>
        /// <returns>Returns a list of all unique transition bookmark names for a given activity</returns>
        [OperationContract(Action = "GetWorkflowStateTransitionBookmarks")]
        List<string> GetWorkflowStateTransitionBookmarks(string className, string assemblyName, string activityName);

        /// <summary>
        /// Gets a list of all unique transition names for a given activity
        /// </summary>
        /// <param name="className">Class name of the content workflow definition</param>
        /// <param name="assemblyName">Assembly name of the content workflow definition</param>
        /// <param name="activityName">Name of the activity</param>
        /// <returns>Returns a list of all unique transition names for a given activity</returns>
        [OperationContract(Action = "GetWorkflowStateTransitionNames")]
        List<string> GetWorkflowStateTransitionNames(string className, string assemblyName, string activityName);

        /// <summary>
        /// Gets a list of all transition destinations for a given activity
        /// </summary>
        /// <param name="className">Class name of the content workflow definition</param>
        /// <param name="assemblyName">Assembly name of the content workflow definition</param>
        /// <param name="activityName">Name of the activity</param>
        /// <returns>Returns a list of all unique transition destination names for a given activity</returns>
        [OperationContract(Action = "GetWorkflowStateTransitionDestinations")]
        List<string> GetWorkflowStateTransitionDestinations(string className, string assemblyName, string activityName);
    }
}
