/*
 * Client for the DxH event service that wraps each call in a delegate and passes it to the base
 * class's InvokeService. DXHFormManager uses AssociateWorkflowsToEvent to tie a form's submit
 * workflow to its submit event.
 */
using Jallavik.DxH.Common.Events;
using Jallavik.DxH.Events;

using System;
using System.Collections.Generic;
using Utility = Jallavik.Cms.CampaignManagement.Utility;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    /// <summary>
    /// The parameterless constructor takes its endpoint from the configured DxH connection data.
    /// </summary>
    internal class DxHEventManagerClient : WCFServiceClient<IEventManager>
    {
        // Default constructor 

        public DxHEventManagerClient() : base(Utility.GetDxhConnectionData().EndPoint)
        {
        }

        // open a connection at a specified endpoint
        public DxHEventManagerClient(string endPointUrl)
            : base(endPointUrl)
        {
        }

        public void AssociateWorkflowsToEvent(List<string> workflowName, EventDefinition Event)
        {
            Action handler = delegate ()
            {
                ServiceInstance.AssociateWorkflowsToEvent(workflowName, Event);


            };

            // Runs the call through the base class instead of calling ServiceInstance directly;
            // RaiseEvent below follows the same pattern.
            InvokeService(handler, true);
        }

        public void RaiseEvent(EventInstance Event)
        {
            Action handler = delegate ()
            {
                ServiceInstance.RaiseEvent(Event);


            };

            InvokeService(handler, true);
        }

    }
}
