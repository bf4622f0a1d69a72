/*
 * Exposes the hub's task service through WCFServiceClient. Each Get, Save and Delete runs its
 * service call inside InvokeService with the flag set to true; the delegate stores any result in a
 * local that the method then returns. The Create methods only build objects in memory, and nothing
 * reaches the service until SaveTask or SaveWorkflow is called with them.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System;
    using Jallavik.DxH.Common.Objects;
    using Jallavik.DxH.Tasks;
    using Utility = Jallavik.Cms.CampaignManagement.Utility;

    /// <summary>
    /// Client for the hub's task service: tasks and workflows are stored by the service; the
    /// Create methods build new tasks and workflows here, to be saved.
    /// </summary>
    internal class DxHTaskManagerClient : WCFServiceClient<ITaskManager>
    {
        /// <summary>
        /// The end point comes from Utility.GetDxhConnectionData, which returns an empty connection
        /// when none is stored.
        /// </summary>
        public DxHTaskManagerClient() : base(Utility.GetDxhConnectionData().EndPoint)
        {
        }

        public DxHTaskManagerClient(string endPointUrl)
            : base(endPointUrl)
        {
        }

        public Task GetTask(Guid taskId)
        {
            Task task = null;
            // task stays null unless the delegate runs and the service returns a task.
            InvokeService(delegate () { task = ServiceInstance.GetTask(taskId); }, true);
            return task;
        }

        public Guid SaveTask(Task task)
        {
            // Guid.Empty is returned unless the service call assigns the saved id.
            Guid taskId = Guid.Empty;
            InvokeService(delegate () { taskId = ServiceInstance.SaveTask(task); }, true);
            return taskId;
        }

        public Workflow GetWorkflow(string workflowName)
        {
            Workflow workflow = null;
            InvokeService(delegate () { workflow = ServiceInstance.GetWorkflow(workflowName); }, true);
            return workflow;
        }

        public void SaveWorkflow(Workflow workflow)
        {
            InvokeService(delegate () { ServiceInstance.SaveWorkflow(workflow); }, true);
        }

        public void DeleteWorkflow(string workflowName)
        {
            InvokeService(delegate () { ServiceInstance.DeleteWorkflow(workflowName); }, true);
        }

        /// <summary>
        /// A mapping task from one object to another with one unmapped entry per target field.
        /// </summary>
        public MappingTask CreateMappingTask(ObjectDefinition sourceObject, ObjectDefinition targetObject)
        {
            MappingTask task = new MappingTask() { SourceObject = sourceObject, TargetObject = targetObject };
            // Each target field gets one entry carrying only its Id, and source fields get none. A
            // targetObject whose Fields is null makes this loop throw.
            foreach (FieldDefinition field in targetObject.Fields)
            {
                task.TargetFields.Add(new MappableField() { Id = field.Id });
            }
            return task;
        }

        public LoginTask CreateLoginTask(string adapterName, string connectionName)
        {
            return new LoginTask() { AdapterName = adapterName, ConnectionName = connectionName };
        }

        public LogoutTask CreateLogoutTask(string adapterName)
        {
            return new LogoutTask() { AdapterName = adapterName };
        }

        public SaveObjectInstanceTask CreateSaveObjectTask(string adapterName)
        {
            return new SaveObjectInstanceTask() { AdapterName = adapterName };
        }

        public GetPropertyBagItemsTask CreateGetPropertyBagItemsTask(string[] itemNames)
        {
            return new GetPropertyBagItemsTask() { ItemNames = itemNames };
        }

        public InvokeOperationTask CreateInvokeOperationTask(string adapterName, string operationName)
        {
            return new InvokeOperationTask() { AdapterName = adapterName, OperationName = operationName };
        }

        public Workflow CreateWorkflow(string workflowName)
        {
            return new Workflow() { WorkflowName = workflowName };
        }
    }
}
