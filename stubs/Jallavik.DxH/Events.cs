// Stand-in for the DxH connector's client library, which no registry serves: the event service's
// contract and its data, as 005's DxHEventManagerClient calls them.
using System.Collections.Generic;
using System.ServiceModel;
using Jallavik.DxH.Common.Objects;

namespace Jallavik.DxH.Common.Events
{
    /// <summary>An event the hub knows by id; raising it runs the workflows associated with it.</summary>
    public class EventDefinition
    {
        public string Id { get; set; }

        /// <summary>The object the event carries (e.g. the submitted form's definition).</summary>
        public ObjectDefinition Payload { get; set; }
    }

    /// <summary>One occurrence of an event: the event's id and the object it happened to.</summary>
    public class EventInstance
    {
        public string Id { get; set; }

        public ObjectInstance Payload { get; set; }
    }
}

namespace Jallavik.DxH.Events
{
    using Jallavik.DxH.Common.Events;

    /// <summary>The hub's event service.</summary>
    [ServiceContract]
    public interface IEventManager
    {
        [OperationContract]
        void AssociateWorkflowsToEvent(List<string> workflowNames, EventDefinition eventDefinition);

        [OperationContract]
        void RaiseEvent(EventInstance eventInstance);
    }
}
