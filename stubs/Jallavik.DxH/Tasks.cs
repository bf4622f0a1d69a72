// Stand-in for the DxH connector's client library, which no registry serves: the task service's
// contract and the tasks and workflows it stores, as 005's form mapping builds them.
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;
using Jallavik.DxH.Common.Objects;

namespace Jallavik.DxH.Tasks
{
    /// <summary>A step of a workflow, stored by the hub under its id.</summary>
    [KnownType(typeof(MappingTask))]
    [KnownType(typeof(LoginTask))]
    [KnownType(typeof(LogoutTask))]
    [KnownType(typeof(SaveObjectInstanceTask))]
    [KnownType(typeof(GetPropertyBagItemsTask))]
    [KnownType(typeof(InvokeOperationTask))]
    public abstract class Task
    {
        public Guid TaskID { get; set; }
    }

    /// <summary>Logs on to a connection of an adapter.</summary>
    public class LoginTask : Task
    {
        public string AdapterName { get; set; }

        public string ConnectionName { get; set; }
    }

    /// <summary>Logs off an adapter.</summary>
    public class LogoutTask : Task
    {
        public string AdapterName { get; set; }
    }

    /// <summary>Saves the current object instance through an adapter.</summary>
    public class SaveObjectInstanceTask : Task
    {
        public string AdapterName { get; set; }
    }

    /// <summary>Reads the named items of the workflow's property bag.</summary>
    public class GetPropertyBagItemsTask : Task
    {
        public string[] ItemNames { get; set; }
    }

    /// <summary>Calls an operation of an adapter.</summary>
    public class InvokeOperationTask : Task
    {
        public string AdapterName { get; set; }

        public string OperationName { get; set; }
    }

    /// <summary>Maps the fields of a source object onto the fields of a target object.</summary>
    public class MappingTask : Task
    {
        public MappingTask()
        {
            TargetFields = new List<MappableField>();
        }

        public ObjectDefinition SourceObject { get; set; }

        public ObjectDefinition TargetObject { get; set; }

        /// <summary>One entry per field of the target object.</summary>
        public List<MappableField> TargetFields { get; set; }
    }

    /// <summary>A target field and how it gets its value.</summary>
    public class MappableField
    {
        public MappableField()
        {
            Mapping = new FieldMapping();
        }

        public string Id { get; set; }

        public FieldMapping Mapping { get; set; }
    }

    /// <summary>How a target field gets its value: by a source field's id, or not at all.</summary>
    public class FieldMapping
    {
        public MappingType MappingType { get; set; }

        /// <summary>For ByField, the id of the source field.</summary>
        public object Value { get; set; }
    }

    public enum MappingType
    {
        None = 0,
        ByField = 1
    }

    /// <summary>A named list of tasks the hub runs in order.</summary>
    public class Workflow
    {
        public Workflow()
        {
            Tasks = new List<Task>();
        }

        public string WorkflowName { get; set; }

        public List<Task> Tasks { get; set; }
    }

    /// <summary>The hub's task service: tasks and workflows stored by id and by name.</summary>
    [ServiceContract]
    [ServiceKnownType(typeof(MappingTask))]
    public interface ITaskManager
    {
        [OperationContract]
        Task GetTask(Guid taskId);

        [OperationContract]
        Guid SaveTask(Task task);

        [OperationContract]
        Workflow GetWorkflow(string workflowName);

        [OperationContract]
        void SaveWorkflow(Workflow workflow);

        [OperationContract]
        void DeleteWorkflow(string workflowName);
    }
}
